Option Explicit On
Option Strict On


Imports System.Runtime.CompilerServices
Imports ObleZa.Common20.Logging.Server


Namespace Data.DB


''' <summary>Provides connections to a SQL Server database</summary>
''' <remarks></remarks>
Public Class KsSqlFactory : Implements IKsDbConnFactory

    ''' <summary>Default instance ID</summary>
    ''' <remarks></remarks>
    Private _BseInstID As String = Guid.NewGuid.ToString()

    ''' <summary>Instance-ID</summary>
    ''' <remarks></remarks>
    Private _InstanceID As String = _BseInstID

    ''' <summary>Last active exception</summary>
    ''' <remarks></remarks>
    Private _LastException As Exception = Nothing

    ''' <summary>Bound logging interface</summary>
    ''' <remarks></remarks>
    Private _Logger As New KsSvrLogWrapper

    ''' <summary>Creates a new factory with standard logger</summary>
    ''' <remarks>To use a distinct logger please use the constructor with a logging engine.</remarks>
    Sub New()
    End Sub

    ''' <summary>Creates a new instance of a SQL connection factory</summary>
    ''' <param name="LogEng">Valid logging engine, Null / Nothing allowed but with obvious effects.</param>
    ''' <remarks></remarks>
    Sub New(ByVal LogEng As KsSvrLoggerBase)
        ' Nothing is stored as given and passed on to every connection this factory creates.
        _Logger.Logger = LogEng
    End Sub

    ''' <summary>Gets or sets the instance ID of this factory</summary>
    ''' <value>Replacement string for instance ID</value>
    ''' <returns>Instance ID of this factory</returns>
    ''' <remarks></remarks>
    ''' <exception cref="Exception">No exceptions are thrown</exception>
    Public Property InstanceID() As String
        Get
            Return _InstanceID
        End Get
        Set(ByVal Value As String)
            ' A null or blank value restores the GUID created with this factory, so InstanceID is
            ' never empty. For example "  " gives that GUID back.
            Value = (String.Empty & Value).Trim()
            If String.IsNullOrEmpty(Value) Then
                _InstanceID = _BseInstID
            Else
                _InstanceID = Value
            End If
        End Set
    End Property

#Region "IKsDbConnFactory Members"

    ''' <summary>Creates a new SQL connection instance</summary>
    ''' <param name="NewConn">Output: The new SqlConnection instance</param>
    ''' <returns>true on success, NewConn will be considered as invalid value</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CreateNewConnection(ByRef NewConn As IKsDbServerConnection) As Boolean _
            Implements IKsDbConnFactory.CreateNewConnection
        ' Synchronized locks on this factory instance, so creation calls on one factory run one at
        ' a time. In the overload that connects, a slow server blocks the other callers for the
        ' whole connect.
        Dim cxSrcName As String = KsStdHelper.GetSourceName()

        Try
            ' Reset at the start of each call, so HasException and LastException describe only the
            ' latest call.
            _LastException = Nothing
            CreateNewConnection = True

            Dim cnnNew As New KsSqlConn
            cnnNew.LogEngine = _Logger.Logger
            NewConn = cnnNew

        Catch ex As Exception
            ' Unlike the overload with a context, NewConn keeps its previous value on failure.
            _LastException = ex
            _Logger.AddEntryErr(ex, cxSrcName)
            CreateNewConnection = False
        End Try
    End Function

    ''' <summary>Creates a new SQL connection instance and opens it using the given parameters.</summary>
    ''' <param name="NewConn">Output: Connection object</param>
    ''' <param name="Context">Declares the context parameters to open the connection.</param>
    ''' <returns>true on success</returns>
    ''' <remarks>On errors the cnn parameter is set to null.</remarks>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function CreateNewConnection(ByVal Context As KsDbContextItem, _
                                        ByRef NewConn As IKsDbServerConnection) As Boolean _
            Implements IKsDbConnFactory.CreateNewConnection
        Dim cxSrcName As String = KsStdHelper.GetSourceName()

        Try
            _LastException = Nothing
            CreateNewConnection = True

            Dim cnnNew As New KsSqlConn
            With cnnNew
                .LogEngine = _Logger.Logger
                ' A null Context yields an unconfigured, unconnected instance and still returns
                ' True.
                If (Context IsNot Nothing) Then
                    ' The setters clamp these values; for example a ConnectTimeOut of 500 becomes
                    ' 2000 ms.
                    .DbCommandTimeOut = Context.CommandTimeOut
                    .DbConnCheckTimeOut = Context.ConnectCheckTimeOut
                    .DbConnectionTimeOut = Context.ConnectTimeOut
                    ' Connect below stores server, user and password again from the same values,
                    ' trimmed. The database name is set only through Connect.
                    .DbServer = Context.ServerName
                    .DbUserName = Context.UserName
                    .DbUserPassword = Context.PassWord
                    .ProgramName = Context.ProgramName

                    ' Connect reports failure through its return value and logs it; that value is
                    ' not checked here. A connection that did not open is still handed out with
                    ' True, and HasDbConn shows its open state.
                    .Connect(Context.ServerName, Context.DataBase, Context.UserName, Context.PassWord)
                End If
            End With
            NewConn = cnnNew

        Catch ex As Exception
            _LastException = ex
            _Logger.AddEntryErr(ex, cxSrcName)
            ' On an exception NewConn is reset to Nothing.
            NewConn = Nothing
            CreateNewConnection = False
        End Try
    End Function

    ''' <summary>Checks if the last function call cause an exception</summary>
    ''' <value>Readonly</value>
    ''' <returns>true if an exception was catched</returns>
    ''' <remarks></remarks>
    ''' <exception cref="Exception">No exceptions are thrown</exception>
    Public ReadOnly Property HasException() As Boolean Implements IKsDbConnFactory.HasException
        Get
            ' True only if the most recent CreateNewConnection call caught an exception.
            Return _LastException IsNot Nothing
        End Get
    End Property

    ''' <summary>Gets the last occured exception</summary>
    ''' <value>Readonly</value>
    ''' <returns>Last occured exception</returns>
    ''' <remarks></remarks>
    ''' <exception cref="Exception">No exceptions are thrown</exception>
    Public ReadOnly Property LastException() As Exception Implements IKsDbConnFactory.LastException
        Get
            Return _LastException
        End Get
    End Property

    ''' <summary>Gets or sets the logging engine</summary>
    ''' <value>Logging engine active</value>
    ''' <returns>Logging engine</returns>
    ''' <remarks></remarks>
    Public Property LogEngine() As KsSvrLoggerBase Implements IKsDbConnFactory.LogEngine
        Get
            Return _Logger.Logger
        End Get
        Set(ByVal Value As KsSvrLoggerBase)
            _Logger.Logger = Value
        End Set
    End Property

#End Region

End Class


End Namespace
