' Wraps a single OLE DB connection to SQL Server that Connect builds from the server, database,
' credential and timeout properties and then opens. Counter delegates registered in _CntrColl are
' invoked with the instance ID in three cases: when a keyed counter is added, when one is removed,
' and when the connection is torn down or the object disposed. Connect and IsConnected also
' forward the computed connection state to HandleCounterConnState. Credentials and the initial
' database must be set before the parameterless Connect; the overloads set them and then call it.
' Connect refuses while a connection object exists, so Disconnect or Reconnect must run before
' connecting again. The timing properties compare stored UTC timestamps and tick counts with
' Date.UtcNow.
Imports System.Data.OleDb

Namespace Data.SqlServer

    Partial Public Class KsOleDbConn : Implements IKsSqlServerConnection, IDisposable

        ' Fields

#Region " --- Fields --- "

        ' Konstanten
#Region " --- Constants --- "
        ''' <summary>
        ''' Connection-type constant for this class; ConnectionType returns the same OleDB value.
        ''' </summary>
        Private Const cConnType As KsSqlConnType = KsSqlConnType.OleDB

        ''' <summary>
        ''' Fallback identifier returned by ProgramName whenever no program name has been set.
        ''' </summary>
        Private cxPROGRAM As String

#End Region

        '
#Region " --- Members --- "
        ''' <summary>
        ''' Passed as the first argument to every counter callback and exposed through InstanceID
        ''' and GetInfoItem.
        ''' </summary>
        Private _InternID As String            ' Eindeutige ID der Instanz
        ''' <summary>
        ''' Holds KsSqlServerCounterDelegate entries. Keyed entries come from AddCounter with a
        ''' non-blank key and can be removed through RemoveCounter; unkeyed entries are only cleared
        ''' by Dispose.
        ''' </summary>
        Private _CntrColl As Collection        ' Collection mit den über Delegates ansprechbaren Counter-Objekten

        Private _Server As String              ' Servername
        Private _User As String                ' User name
        Private _Pwd As String                 ' User's Passwort
        ''' <summary>
        ''' When True, Connect writes Integrated Security=SSPI and leaves UserName and UserPassword
        ''' out of the connection string.
        ''' </summary>
        Private _IntSec As Boolean             ' Flag, used integrated Security (if True)
        Private _InitDb As String ' Anmeldedatenbank
        ''' <summary>
        ''' Set and read by callers through IsInUse; GetInfoItem reports it as InUse.
        ''' </summary>
        Private _IsInUse As Boolean            ' Flag, if object is in Use

        ''' <summary>
        ''' Written as Connect Timeout only when above zero; the ConnectionTimeOut setter turns any
        ''' value below 1 into 15.
        ''' </summary>
        Private _ConnTimeout As Integer        ' Connect-Timeout

        ''' <summary>
        ''' Nothing until Connect creates it and again after Disconnect; Connect treats a
        ''' non-Nothing value as already connected and returns False.
        ''' </summary>
        Private _MyConn As OleDbConnection

        ' Context for execute/ trace
        Private _Context As String             ' Context

        ' Company / Programname
        Private _ProgName As String

        ' Connection Infos
        Private _StartTime As Date      ' First Connection attempt
        ''' <summary>
        ''' UTC start of the current or last connection; ConnDurationActual and ConnDurationTotal
        ''' compare it with Date.UtcNow, and a value in the future counts as not connected.
        ''' </summary>
        Private _LastCnnStart As Date   ' Laste connectiontime
        ''' <summary>
        ''' Tick count, turned into a TimeSpan by ConnDurationActual when no connection is active.
        ''' </summary>
        Private _CnnDurLast As Long     ' duration of the last connection
        ''' <summary>
        ''' Tick count that ConnDurationTotal adds to the time elapsed since _LastCnnStart.
        ''' </summary>
        Private _CnnDurTotal As Long    ' duration of the last connectionsTotalTicks

        ' Last access to the connection (started)
        Private _LastAccess As Date
#End Region

#End Region

        ' Cleanup
#Region " --- Close - Dispose - Finalize - - - "

        ''' <summary>
        ''' Closes the Adapt reader, then Reader, then disposes Cmd. Each step has its own Try, so a
        ''' failure in one still lets the others run. ByRef lets the caller's variables be set to
        ''' Nothing.
        ''' </summary>
        Public Sub CloseDataAcc(ByRef Cmd As OleDbCommand, ByRef Reader As OleDbDataReader, ByRef Adapt As OleDbDataReader)
            ' Verbindungen schließen und Objekte zerstören
            ' Adapter
            If Adapt IsNot Nothing Then
                Try
                    Adapt.Close()
                    ' Cleared only after Close succeeded; if Close throws, the caller's reference
                    ' stays set.
                    Adapt = Nothing
                Catch ex As Exception

                End Try
            End If
            ' Reader
            If Reader IsNot Nothing Then
                Try
                    Reader.Close()
                    Reader = Nothing
                Catch ex As Exception

                End Try
            End If
            ' Command
            If Cmd IsNot Nothing Then
                Try
                    Cmd.Dispose()
                    Cmd = Nothing
                Catch ex As Exception

                End Try
            End If
        End Sub

        '
        ' Destructor
        '
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)

            ' --- Lokale Variablen ------
            Dim xCounter As KsSqlServerCounterDelegate      ' Temp-Object für Aufruf der Status-Callbacks
            ' --- Ende Lokale Variablen -

            ' If already diposed, wird
            If _disposedValue Then Exit Sub
            ' Set before Disconnect runs, so IsDisposing and GetInfoItem's IsDispose already
            ' report True while the teardown is in progress; it is not reset afterwards.
            _IsDisposing = True

            ' Kapseln der Verbindung
            If disposing Then
                ' Runs only on an explicit Dispose; Disconnect invokes each counter with (id,
                ' False, False, False) before the loop below sends (id, False, True, False).
                Me.Disconnect()
            End If
            ' Status-Callbacks melden, dass Verbindung gleich beendet wird 
            For Each xCounter In Me._CntrColl
                ' Every counter, keyed or not, gets the same (id, False, True, False) call that
                ' RemoveCounter makes for a single counter, and then the collection is emptied.
                xCounter.Invoke(Me._InternID, False, True, False)
            Next xCounter
            Me._CntrColl.Clear()

            ' Reset Flag
            Me._disposedValue = True

        End Sub

        ' IDisposable

        ' This code added by Visual Basic to correctly implement the disposable pattern.
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

#End Region

        ' Counter
#Region " --- Status-Callback (Counter) --- "

        ''' <summary>
        ''' Registers a counter delegate. A Nothing key becomes empty through the concatenation and
        ''' blanks are trimmed. An empty key adds the delegate without a key and without invoking
        ''' it. A key already present is left untouched yet still yields True. A new key is stored
        ''' and invoked at once. False only comes from an exception during Add or Invoke.
        ''' </summary>
        Public Function AddCounter(ByVal Key As String, ByVal CounterDelegate As KsSqlServerCounterDelegate) As Boolean Implements IKsSqlServerConnection.AddCounter

            ' --- Lokale Variablen ------
            ' --- Ende Lokale Variablen -

            Try
                ' Verify Key
                Key = ("" & Key).Trim
                If String.IsNullOrEmpty(Key) Then

                    ' Add Object with Anonymos Key
                    Me._CntrColl.Add(CounterDelegate, Nothing, Nothing, Nothing)

                Else

                    ' Check if object exists
                    If Me._CntrColl.Contains(Key) Then

                    Else

                        ' Add Object with Key
                        Me._CntrColl.Add(CounterDelegate, Key, Nothing, Nothing)
                        ' Gives the new counter the current state immediately; IsConnected also
                        ' calls HandleCounterConnState as a side effect.
                        CounterDelegate.Invoke(Me._InternID, True, False, Me.IsConnected)

                    End If

                End If

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Invokes the counter with (id, False, True, False) and then removes it. The key is not
        ''' trimmed here as it is in AddCounter, so it must equal the trimmed key used there. An
        ''' unknown key gives False.
        ''' </summary>
        Public Function RemoveCounter(ByVal Key As String) As Boolean Implements IKsSqlServerConnection.RemoveCounter

            ' Provide Standard Result
            RemoveCounter = True

            Try
                ' Check if object exists
                If Me._CntrColl.Contains(Key) Then

                    ' Report removal and remove object
                    CType(Me._CntrColl(Key), KsSqlServerCounterDelegate).Invoke(Me._InternID, False, True, False)
                    ' Removed only after the callback returned; if the callback throws, the entry
                    ' stays and the result is False.
                    Me._CntrColl.Remove(Key)
                    Return True

                End If

                ' Not found
                RemoveCounter = False

            Catch ex As Exception
                Return False
            End Try

        End Function

#End Region

        '
#Region " --- Connect & Disconnect --- "

        ''' <summary>
        ''' Builds an SQLOLEDB connection string from the properties and opens it. Returns False,
        ''' changing nothing, when a connection object already exists. Also returns False when Open
        ''' throws or the resulting state is Closed or carries the Broken flag. Example:
        ''' IntegratedSecurity True, Server db1, InitialDatabase Sales and ConnectionTimeOut 30 give
        ''' Provider SQLOLEDB, Data Source db1, Initial Catalog Sales, Integrated Security SSPI and
        ''' Connect Timeout 30.
        ''' </summary>
        Public Overloads Function Connect() As Boolean Implements IKsSqlServerConnection.Connect

            ' --- Local Variables ----------
            Dim xSb As OleDbConnectionStringBuilder
            ' --- End Local Variables ------

            '
            Try

                ' Falls bereits eine Verbindung besteht, nix machen (Anwender soll kapseln!)
                If Me._MyConn IsNot Nothing Then Return False

                ' Start connecting
                Connect = True

                ' Build Connectionstring
                xSb = New OleDbConnectionStringBuilder

                With xSb
                    .Provider = "SQLOLEDB"
                    .DataSource = Me.Server
                    .Item("Initial Catalog") = Me.InitialDatabase
                    If Me.IntegratedSecurity Then
                        .Item("Integrated Security") = "SSPI"
                    Else
                        .Item("User ID") = Me.UserName
                        .Item("Password") = Me.UserPassword
                    End If
                    ' Skipped for 0 so the provider default applies; the property setter itself
                    ' never stores values below 1.
                    If Me.ConnectionTimeOut > 0 Then .Item("Connect Timeout") = Me.ConnectionTimeOut
                End With

                '
                ' Now Connect
                Me._MyConn = New OleDbConnection(xSb.ConnectionString)

                ' Verbindung öffnen
                Me._MyConn.Open()

                ' Count Counters
                Me.HandleCounterConnState(Me._MyConn.State <> ConnectionState.Closed _
                                            And (Me._MyConn.State And ConnectionState.Broken) <> ConnectionState.Broken)

                ' Check Status
                Connect = Me._MyConn.State <> ConnectionState.Closed _
                          And (Me._MyConn.State And ConnectionState.Broken) <> ConnectionState.Broken

                ' Done
            Catch ex As Exception
                ' Open failures end here; _MyConn keeps the unopened object, so a later Connect
                ' returns False until Disconnect or Reconnect clears it.
                Connect = False
            End Try

        End Function

        ' --- Reduced Calls ---------
        Public Overloads Function Connect(ByVal Server As String) As Boolean Implements IKsSqlServerConnection.Connect
            ' --- Begin Local Variables
            ' --- End Local Variables

            Try

                ' Set Parameter
                ' no username
                ' no password
                ' => IntegratedSecurity TRUE
                Me.Server = Server
                ' Blanks the credentials for integrated security; InitialDatabase and
                ' ConnectionTimeOut keep whatever values they had before.
                Me.UserName = String.Empty
                Me.UserPassword = String.Empty
                Me.IntegratedSecurity = True

                ' Connect...
                Return Me.Connect

            Catch ex As Exception
                Return False

            End Try

        End Function

        ''' <summary>
        ''' Sets SQL Server login credentials and turns integrated security off before delegating to
        ''' Connect; like the other overloads, it returns False if a connection object already
        ''' exists.
        ''' </summary>
        Public Overloads Function Connect(ByVal Server As String _
                                          , ByVal UserName As String _
                                          , ByVal PassWord As String) As Boolean Implements IKsSqlServerConnection.Connect

            ' --- Begin Local Variables
            ' --- End Local Variables

            Try

                ' Set Parameter
                ' => IntegratedSecurity FALSE
                Me.Server = Server
                Me.UserName = UserName
                Me.UserPassword = PassWord
                Me.IntegratedSecurity = False

                ' Connect...
                Return Me.Connect

            Catch ex As Exception
                Return False

            End Try

        End Function
        ' --- Reduced Calls ---------

        Public Function IsConnected() As Boolean Implements IKsSqlServerConnection.IsConnected

            ' --- Local Variables ----------
            ' --- End Local Variables ------

            Try
                ' A missing connection object counts as disconnected and is still forwarded to
                ' HandleCounterConnState.
                If Me._MyConn Is Nothing Then
                    Me.HandleCounterConnState(False)
                    Return False
                Else
                    ' Connected means the state is not Closed and the Broken bit is clear, the
                    ' same test Connect uses. The result goes to HandleCounterConnState on every
                    ' call, so polling IsConnected also drives the counter handling.
                    Me.HandleCounterConnState(Not (Me._MyConn.State = ConnectionState.Closed _
                                              Or (Me._MyConn.State And ConnectionState.Broken) = ConnectionState.Broken))
                    Return Not (Me._MyConn.State = ConnectionState.Closed _
                          Or (Me._MyConn.State And ConnectionState.Broken) = ConnectionState.Broken)
                End If
            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Returns True when there is nothing to disconnect. Otherwise it closes an open
        ''' connection, disposes it and clears the field so Connect can run again, then invokes each
        ''' counter with (id, False, False, False) while holding a lock on the collection. False
        ''' means an exception occurred, after which _MyConn may still be set.
        ''' </summary>
        Public Function Disconnect() As Boolean Implements IKsSqlServerConnection.Disconnect

            ' --- Local Variables ----------
            Dim xCounter As KsSqlServerCounterDelegate      ' Counter objekt tor temp Ablage des Counters
            ' --- End Local Variables ------

            '
            Try

                ' if not connected, close all and provide true as result
                If Me._MyConn Is Nothing Then
                    Return True
                End If

                ' If open, connection closed
                If (Me._MyConn.State And ConnectionState.Open) = ConnectionState.Open Then
                    ' Tested as a bit flag, so a state that combines Open with Executing or
                    ' Fetching still gets closed.
                    Me._MyConn.Close()
                End If

                ' Dispose connection
                Me._MyConn.Dispose()
                Me._MyConn = Nothing

                ' Run through all counters to invoke them
                SyncLock Me._CntrColl

                    For Each xCounter In Me._CntrColl
                        ' Invoke Counter
                        xCounter.Invoke(Me._InternID, False, False, False)
                    Next

                End SyncLock

                ' Done
                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

#End Region

        ' DB handling
#Region " --- DBs deal with results --- "


        '
        Public Function DatabaseExists(ByVal DatabaseName As String _
                                       , ByVal IgnoreCase As Boolean) As Boolean Implements IKsSqlServerConnection.DatabaseExists


            ' --- Lokale Variablen ------
            ' --- Ende Lokale Variablen -

            Try
                ' Vorgabe-Ergebnis
                DatabaseExists = False

                ' Handling
            Catch ex As Exception
                Return False
            End Try

        End Function

        '
        Public Overloads Function GetDatabaseNames() As Collection Implements IKsSqlServerConnection.GetDatabaseNames

            ' --- Local Variables ----------
            ' --- End Local Variables ------


            Try
                Return Me.GetDatabaseNames("", False)

            Catch ex As Exception
                Return New Collection
            End Try

        End Function

        '
        Public Overloads Function GetDatabaseNames(ByVal MatchPattern As String _
                                                   , ByVal IgnoreCase As Boolean) As Collection Implements IKsSqlServerConnection.GetDatabaseNames

            Try
                Return New Collection

            Catch ex As Exception
                Return New Collection
            End Try


        End Function

#End Region

        ' Properties
#Region " --- Properties --- "
        ''' <summary>
        ''' Example: assigning 0 or -5 stores 15, while 30 stays 30.
        ''' </summary>
        Public Property ConnectionTimeOut() As Integer Implements IKsSqlServerConnection.ConnectionTimeOut

            ' --- Begin Local Variables
            ' --- End Local Variables

            Get
                Return Me._ConnTimeout
            End Get
            Set(ByVal value As Integer)
                If value < 1 Then value = 15

                Me._ConnTimeout = value
            End Set
        End Property

        Public ReadOnly Property ConnectionType() As KsSqlConnType Implements IKsSqlServerConnection.ConnectionType
            Get
                Return KsSqlConnType.OleDB
            End Get
        End Property

        Public Property Context() As String Implements IKsSqlServerConnection.Context
            Get
                Context = Me._Context
            End Get
            Set(ByVal value As String)
                ' Concatenating with an empty string turns Nothing into an empty string before
                ' trimming; ConnectionName leaves out an empty context.
                Me._Context = ("" & value).Trim
            End Set
        End Property

        '
        Public ReadOnly Property DbConnection() As System.Data.Common.DbConnection Implements IKsSqlServerConnection.DbConnection
            Get
                ' Returns the same object as OleDbConn, but reading it here does not update
                ' LastAccess.
                Return Me._MyConn
            End Get
        End Property

        '
        Public Property InitialDatabase() As String Implements IKsSqlServerConnection.InitialDatabase
            Get
                Return Me._InitDb
            End Get
            Set(ByVal value As String)
                Me._InitDb = ("" & value).Trim
            End Set
        End Property

        '
        Public ReadOnly Property InstanceID() As String Implements IKsSqlServerConnection.InstanceID
            Get
                Return Me._InternID
            End Get
        End Property

        '
        Public Property IntegratedSecurity() As Boolean Implements IKsSqlServerConnection.IntegratedSecurity
            Get
                Return Me._IntSec
            End Get
            Set(ByVal value As Boolean)
                Me._IntSec = value
            End Set
        End Property

        '
        Public Property IsInUse() As Boolean Implements IKsSqlServerConnection.IsInUse
            Get
                Return Me._IsInUse
            End Get
            Set(ByVal value As Boolean)
                Me._IsInUse = value
            End Set
        End Property

        '
        Public ReadOnly Property OdbcConn() As System.Data.Odbc.OdbcConnection Implements IKsSqlServerConnection.OdbcConn
            Get
                ' This class only wraps an OLE DB connection, so the ODBC accessor always returns
                ' Nothing.
                Return Nothing
            End Get
        End Property

        '
        Public ReadOnly Property OleDbConn() As OleDbConnection Implements IKsSqlServerConnection.OleDbConn
            Get
                ' Zuletzt genutzt...
                Me._LastAccess = Date.UtcNow
                ' Each read stamps LastAccess with the current UTC time, so callers that fetch the
                ' connection through this property keep LastAccess current.
                Return Me._MyConn
            End Get
        End Property

        ''' <summary>
        ''' Disconnect clears _MyConn, which lets the following Connect pass its already-connected
        ''' check; if Disconnect returns False, the connection is left as it is and False is
        ''' returned.
        ''' </summary>
        Public Function Reconnect() As Boolean Implements IKsSqlServerConnection.Reconnect
            ' --- Local Variables ----------
            ' --- End Local Variables ------


            Try
                If Not Me.Disconnect Then Return False
                Return Me.Connect

            Catch ex As Exception

            End Try


        End Function

        Public Property Server() As String Implements IKsSqlServerConnection.Server
            Get
                Return Me._Server
            End Get
            Set(ByVal value As String)
                Me._Server = ("" & value).Trim
            End Set
        End Property

        '
        Public ReadOnly Property SqlConnection() As System.Data.SqlClient.SqlConnection Implements IKsSqlServerConnection.SqlConnection
            Get
                ' Always Nothing here; the open connection is reachable only through OleDbConn or
                ' DbConnection.
                Return Nothing
            End Get
        End Property

        Public Property UserName() As String Implements IKsSqlServerConnection.UserName
            Get
                UserName = Me._User
            End Get
            Set(ByVal value As String)
                Me._User = ("" & value).Trim
            End Set
        End Property

        Public Property UserPassword() As String Implements IKsSqlServerConnection.UserPassword
            Get
                Return Me._Pwd
            End Get
            Set(ByVal value As String)
                ' Not trimmed, unlike UserName, so leading or trailing spaces in a password are
                ' kept; Nothing becomes an empty string.
                Me._Pwd = ("" & value)
            End Set
        End Property

        Public ReadOnly Property StartTime() As Date Implements IKsSqlServerConnection.StartTime
            Get
                Return Me._StartTime
            End Get
        End Property

        Public ReadOnly Property Duration() As TimeSpan Implements IKsSqlServerConnection.Duration
            Get
                ' Elapsed time since _StartTime, measured against UTC.
                Return Date.UtcNow.Subtract(Me._StartTime)
            End Get
        End Property

        Public ReadOnly Property ConnStart() As Date Implements IKsSqlServerConnection.ConnStart
            Get
                Return Me._LastCnnStart
            End Get
        End Property

        Public ReadOnly Property ConnDurationActual() As TimeSpan Implements IKsSqlServerConnection.ConnDurationActual
            Get
                ' A start time earlier than now counts as an active connection and gives the live
                ' elapsed time; otherwise the stored _CnnDurLast ticks are returned. Example: a
                ' start at 10:00:00 UTC read at 10:00:05 gives 5 seconds.
                If Me._LastCnnStart < Date.UtcNow Then
                    ' Connection active
                    Return Date.UtcNow.Subtract(Me._LastCnnStart)
                Else
                    ' Connection (actually) not active
                    Return New TimeSpan(Me._CnnDurLast)
                End If
            End Get
        End Property

        Public ReadOnly Property ConnDurationTotal() As TimeSpan Implements IKsSqlServerConnection.ConnDurationTotal
            Get

                ' Example: 20 seconds stored in _CnnDurTotal and a start 5 seconds ago give 25
                ' seconds; a start time in the future returns just the stored 20 seconds.
                If Me._LastCnnStart > Date.UtcNow Then
                    ' initial start time is in future ==> no Accesses
                    Return New TimeSpan(Me._CnnDurTotal)
                Else
                    Return New TimeSpan(Me._CnnDurTotal + Date.UtcNow.Subtract(Me._LastCnnStart).Ticks)
                End If

            End Get
        End Property

        ' Last Access to the connection
        Public Property LastAccess() As Date Implements IKsSqlServerConnection.LastAccess
            Get
                Return Me._LastAccess
            End Get
            Set(ByVal value As Date)
                ' Values that are not UTC pass through ToUniversalTime, which treats both Local
                ' and Unspecified kinds as local time.
                If value.Kind = DateTimeKind.Utc Then
                    Me._LastAccess = value
                Else
                    Me._LastAccess = value.ToUniversalTime
                End If
            End Set
        End Property

        ' --- Company / Program identifier -----
        ' Aufrufende Firma / Bediener-ID
        Public Property ProgramName() As String Implements IKsSqlServerConnection.ProgramName
            Get
                ' The setter trims whitespace-only names to empty, so they also fall back to
                ' cxPROGRAM.
                If Me.HasProgramName Then
                    ' Userdefinierter ProgrammIdentifier
                    Return Me._ProgName
                Else
                    Return Me.cxPROGRAM
                End If
            End Get
            Set(ByVal value As String)
                Me._ProgName = ("" & value).Trim
            End Set
        End Property

        ' Flag, ob Programname initialisiert ist
        Public ReadOnly Property HasProgramName() As Boolean Implements IKsSqlServerConnection.HasProgramName
            Get
                Return Not String.IsNullOrEmpty(Me._ProgName)
            End Get
        End Property

        '
        Public Function ConnectionName() As String Implements IKsSqlServerConnection.ConnectionName

            '
            Try
                ' Example: ProgramName Import and Context Nightly give "Import, Nightly"; an empty
                ' context gives just "Import".
                ConnectionName = Me.ProgramName

                ' Context
                If Not String.IsNullOrEmpty(Me._Context) Then
                    ConnectionName &= ", " & Me._Context
                End If

            Catch ex As Exception
                ConnectionName = String.Empty
            End Try

        End Function

        '
        Public Function GetInfoItem() As KsSqlConnInfoItem Implements IKsSqlServerConnection.GetInfoItem

            ' --- Lokale Variablen ------
            Dim ConnInfo As KsSqlConnInfoItem
            ' --- Ende Lokale Variablen -

            Try
                '
                ConnInfo = New KsSqlConnInfoItem
                ' Builds a snapshot from the properties. IsConnected is read here too, so taking a
                ' snapshot also triggers HandleCounterConnState.
                With ConnInfo
                    .ConnectionName = Me.ConnectionName
                    .ConnDurationActual = Me.ConnDurationActual
                    .ConnDurationTotal = Me.ConnDurationTotal
                    .ConnStart = Me._LastCnnStart
                    .Context = Me.Context
                    .Duration = Me.Duration
                    .InstanceID = Me._InternID
                    .InUse = Me._IsInUse
                    .IsConnected = Me.IsConnected
                    ' True from the start of Dispose, not only after it has finished.
                    .IsDispose = Me.IsDisposing Or Me.IsDisposed
                    .LastAccess = Me.LastAccess
                    .ProgramName = Me.ProgramName
                    .StartTime = Me.StartTime
                End With

                ' Result
                Return ConnInfo

            Catch ex As Exception
                Return New KsSqlConnInfoItem
            End Try

        End Function

        '
        ' Dispose state
        '
        Public ReadOnly Property IsDisposed() As Boolean Implements IKsSqlServerConnection.IsDisposed
            Get
                Return Me._disposedValue
            End Get
        End Property
        '
        ' and the disposing state
        '
        Public ReadOnly Property IsDisposing() As Boolean Implements IKsSqlServerConnection.IsDisposing
            Get
                Return Me._IsDisposing
            End Get
        End Property

        '
        Public Sub DisposeMe() Implements IKsSqlServerConnection.DisposeMe
            ' Interface entry to the public Dispose, so holders of an IKsSqlServerConnection run
            ' the same teardown and finalizer suppression.
            Me.Dispose()
        End Sub

#End Region

        '
#Region " --- BackingStore: Properties and members --- "

        ''' <summary>
        ''' Set at the end of Dispose(Boolean); any later Dispose call returns at once.
        ''' </summary>
        Private _disposedValue As Boolean        ' To detect redundant calls

        ''' <summary>
        ''' Set at the start of Dispose(Boolean) and read by IsDisposing.
        ''' </summary>
        Private _IsDisposing As Boolean

#End Region

    End Class



End Namespace
