' Watches whether a SQL Server instance can be reached by running a background thread that, every
' CheckInterval seconds, optionally pings the host and then opens or reuses a SqlConnection and
' proves access by reading the database list. It reads that list either through GetSchema or
' through a COUNT query on sys.databases. The Start overloads copy their arguments into the
' properties and then call the parameterless Start, which creates the worker thread only if none
' exists. The worker publishes its verdict in _SvrIsReachable and a text trace in _LastMsg. Stop
' sets _StopThread and waits for the worker to clear _Thrd when it exits, while Dispose aborts the
' thread and closes the shared connection.
Imports System.Net.NetworkInformation

Namespace Tools.DB
Public Class QuavitoDbReachCheck
    Implements IDisposable
	Private _DbServer As String = String.Empty
	Private _DbIntSec As Boolean = True
	Private _DbUsrNme As String = String.Empty
	Private _DbUsrPwd As String = String.Empty
	Private _CheckWithPing As Boolean = True
	''' <summary>
	''' Seconds between two checks by the worker; when set through CheckInterval it stays within 5
	''' to 360.
	''' </summary>
	Private _CheckInterv As Integer = 10
	''' <summary>
	''' The worker's latest verdict; it is reset to False when the worker starts, when Stop is
	''' called and when the worker exits.
	''' </summary>
	Private _SvrIsReachable As Boolean = False
	Private _Thrd As System.Threading.Thread = Nothing
	Private _CNN As SqlClient.SqlConnection = Nothing
	''' <summary>
	''' Set by Stop to ask the worker loop to end; the parameterless Start clears it before
	''' launching a new thread.
	''' </summary>
	Private _StopThread As Boolean = False
    Private _LastMsg As String = String.Empty
	''' <summary>
	''' When True, the worker runs a COUNT(*) query on sys.databases instead of calling
	''' GetSchema("databases").
	''' </summary>
	Private _NewConnCheck As Boolean = False
	''' <summary>
	''' Command timeout in seconds for that query.
	''' </summary>
	Private _NewConnCheckTimout As Integer = 5

    'To detect redundant calls
    Private _disposedValue As Boolean = False
	''' <summary>
	''' Set as soon as Dispose begins, so the worker loop ends through DoDisposing even before
	''' _disposedValue is set.
	''' </summary>
	Private _IsDisposing As Boolean = False

#Region "Constructor"
    ''' <summary>
    ''' Creates an idle instance; nothing is monitored until a Start overload is called.
    ''' </summary>
    Public Sub New()
        'Nothing to do
    End Sub
	''' <summary>
	''' Constructors that take a server start monitoring right away and discard Start's result, so a
	''' failure shows only in LastMessage and IsWorking.
	''' </summary>
	Public Sub New(xDbServer As String)
		Me.Start(xDbServer)
	End Sub
	Public Sub New(xDbServer As String, xWithPing As Boolean)
		Me.CheckWithPing = xWithPing
		Me.Start(xDbServer)
	End Sub
	Public Sub New(xDbServer As String, xWithPing As Boolean, xInterval As Integer)
		Me.Start(xDbServer, xWithPing, xInterval)
	End Sub
	Public Sub New(xDbServer As String, xIntegratedSecurity As Boolean, xDbUserName As String, xDbUserPassword As String, WithPing As Boolean)
		' Uses the default interval of 10 seconds.
		Me.Start(xDbServer, xIntegratedSecurity, xDbUserName, xDbUserPassword, WithPing, 10)
	End Sub
	Public Sub New(xDbServer As String, xIntegratedSecurity As Boolean, xDbUserName As String, xDbUserPassword As String, WithPing As Boolean, xInterval As Integer)
		Me.Start(xDbServer, xIntegratedSecurity, xDbUserName, xDbUserPassword, WithPing, xInterval)
	End Sub
#End Region 'Constructor

#Region "Props/Functions"
	Public Property NewConnCheckUse As Boolean
		Get
			Return Me._NewConnCheck
		End Get
		Set(value As Boolean)
			Me._NewConnCheck = value
		End Set
	End Property
	Public Property NewConnCheckTimeout As Integer
		Get
			Return Me._NewConnCheckTimout
		End Get
		Set(value As Integer)
			' Values below 1 become 1 second.
			If value < 1 Then value = 1
			Me._NewConnCheckTimout = value
		End Set
	End Property
	Public Property DbServer As String
		Get
			Return Me._DbServer
		End Get
		Set(value As String)
			' Concatenating with String.Empty turns Nothing into an empty string before trimming,
			' so these string properties never hold Nothing.
			Me._DbServer = (String.Empty & value).Trim
		End Set
	End Property
	Public Property DbIntegratedSecurity As Boolean
		Get
			Return Me._DbIntSec
		End Get
		Set(value As Boolean)
			Me._DbIntSec = value
		End Set
	End Property
	Public Property DbUserName As String
		Get
			Return Me._DbUsrNme
		End Get
		Set(value As String)
			Me._DbUsrNme = (String.Empty & value).Trim
		End Set
	End Property
	Public Property DbUserPassword As String
		Get
			Return Me._DbUsrPwd
		End Get
		Set(value As String)
			Me._DbUsrPwd = (String.Empty & value).Trim
		End Set
	End Property
	Public Property CheckWithPing As Boolean
		Get
			Return Me._CheckWithPing
		End Get
		Set(value As Boolean)
			Me._CheckWithPing = value
		End Set
	End Property
	Public Property CheckInterval As Integer
		Get
			Return Me._CheckInterv
		End Get
		Set(value As Integer)
			' Clamps the value to 5..360; for example, 2 becomes 5 and 1000 becomes 360.
			Select Case value
				Case Is < 5
					Me._CheckInterv = 5
				Case Is > 360
					Me._CheckInterv = 360
				Case Else
					Me._CheckInterv = value
			End Select
		End Set
	End Property
	Public ReadOnly Property ServerIsReachable As Boolean
		Get
			Try
				' True only while a worker thread object exists; the worker sets _Thrd to Nothing
				' on exit.
				Return Me._SvrIsReachable And (Me._Thrd IsNot Nothing)
			Catch ex As Exception
				Return False
			End Try
		End Get
	End Property
	Public ReadOnly Property LastMessage As String
		Get
			Return Me._LastMsg
		End Get
	End Property
	Public ReadOnly Property IsWorking As Boolean
		Get
			Try
				If Me.IsDisposed Then Return False
				If Me._Thrd Is Nothing Then Return False
				' The thread counts as working when neither the Unstarted nor the Stopped bit is
				' set, so a worker sleeping between checks still counts.
				Return (CInt(Me._Thrd.ThreadState) And CInt(System.Threading.ThreadState.Unstarted Or System.Threading.ThreadState.Stopped)) = 0
			Catch ex As Exception
				Return False
			End Try
		End Get
	End Property

	Public Function Start() As Boolean
		Try
			Me._LastMsg = String.Empty
			If Me.IsDisposed Then
				Me._LastMsg = "Instance is disposed!"
				Return False
			End If
			Start = True
			' If a thread already exists, no second one is created. The running worker reads
			' DbServer and the ping settings live, but it builds the connection string only when
			' it creates a new connection.
			If Not (Me._Thrd Is Nothing) Then
				Start = (CInt(Me._Thrd.ThreadState) And CInt(System.Threading.ThreadState.Running)) = 0 Or (CInt(Me._Thrd.ThreadState) And CInt(System.Threading.ThreadState.Unstarted)) = System.Threading.ThreadState.Unstarted
				Return Start
			End If
			Me._Thrd = New System.Threading.Thread(AddressOf Me.CheckConnWorker)
			' A background thread does not keep the process alive.
			Me._Thrd.IsBackground = True
			' Cleared before starting, so an earlier Stop request does not end the new worker at
			' once.
			_StopThread = False
			Me._Thrd.Start()
		Catch ex As Exception
			Me._LastMsg = "[Start] -> " & ex.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Resets to integrated security, ping on and a 10-second interval before starting.
	''' </summary>
	Public Function Start(xDbServer As String) As Boolean
		Try
			Me._LastMsg = String.Empty
			If Me.IsDisposed Then
				Me._LastMsg = "Instance is disposed!"
				Return False
			End If
			Me.DbServer = xDbServer
			Me.DbIntegratedSecurity = True
			Me.DbUserName = String.Empty
			Me.DbUserPassword = String.Empty
			Me.CheckWithPing = True
			Me.CheckInterval = 10
			Return Me.Start()
		Catch ex As Exception
			Me._LastMsg = "[Start] -> " & ex.Message
			Return False
		End Try
	End Function
	''' <summary>
	''' Like the overload above, but takes the caller's ping and interval settings.
	''' </summary>
	Public Function Start(xDbServer As String, xWithPing As Boolean, xInterval As Integer) As Boolean
		Try
			Me._LastMsg = String.Empty
			If Me.IsDisposed Then
				Me._LastMsg = "Instance is disposed!"
				Return False
			End If
			Me.DbServer = xDbServer
			Me.DbIntegratedSecurity = True
			Me.DbUserName = String.Empty
			Me.DbUserPassword = String.Empty
			Me.CheckWithPing = xWithPing
			Me.CheckInterval = xInterval
			Return Me.Start()
		Catch ex As Exception
			Me._LastMsg = "[Start] -> " & ex.Message
			Return False
		End Try
	End Function
	Public Function Start(xDbServer As String, xIntegratedSecurity As Boolean, xDbUserName As String, xDbUserPassword As String, xWithPing As Boolean, xInterval As Integer) As Boolean
		Try
			Me._LastMsg = String.Empty
			If Me.IsDisposed Then
				Me._LastMsg = "Instance is disposed!"
				Return False
			End If
			Me.DbServer = xDbServer
			Me.DbIntegratedSecurity = xIntegratedSecurity
			Me.DbUserName = xDbUserName
			Me.DbUserPassword = xDbUserPassword
			Me.CheckWithPing = xWithPing
			Me.CheckInterval = xInterval
			Return Me.Start()
		Catch ex As Exception
			Me._LastMsg = "[Start] -> " & ex.Message
			Return False
		End Try
	End Function

	Public Function [Stop]() As Boolean
		Try
			[Stop] = True
			' Cleared first, so readers see the server as unreachable while the worker is still
			' finishing.
			Me._SvrIsReachable = False
			If Me._Thrd Is Nothing Then
				[Stop] = True
				Return [Stop]
			End If
			' StopUntil holds the time the wait began. The loop polls every 5 ms for up to about 5
			' s until the worker sets _Thrd to Nothing at exit.
			Dim StopUntil As DateTime = Now
			Me._StopThread = True
			Dim StopIntv As TimeSpan
			Do
				StopIntv = Now.Subtract(StopUntil)
				System.Threading.Thread.Sleep(5)
			Loop While (Not Me._Thrd Is Nothing) And StopIntv.TotalMilliseconds <= 5000

			' False means the worker did not exit in time; _StopThread stays set, so the worker
			' may still exit later.
			If StopIntv.TotalMilliseconds > 5000 Then
				[Stop] = False
				Return [Stop]
			End If
			If Not Me._Thrd Is Nothing Then
				[Stop] = False
				Return [Stop]
			End If

		Catch ex As Exception
			Me._SvrIsReachable = False
			Return False
		End Try
	End Function

	Private Sub CheckConnWorker()
		' A date far in the past makes the first check run at once, because the elapsed time
		' already exceeds any interval up to 360 s.
		Dim CheckedLastOn As New DateTime(2010, 01, 01)
        Dim status As Boolean = False
        Dim CNNStrBuilder As New SqlClient.SqlConnectionStringBuilder
        Me._SvrIsReachable = False
        Try
            ' The loop sleeps 10 ms per pass, so a Stop or Dispose request is seen within one
            ' check plus about 10 ms.
            Do While (Not Me._StopThread) And (Not Me.DoDisposing)
                If (Now.Subtract(CheckedLastOn).TotalSeconds >= Me._CheckInterv) Then
					Me._LastMsg = String.Empty
                    If Me._CheckWithPing Then
                        Dim Pging As New Ping
                        Try
                            ' The timeout is 2 ms, so a host that answers more slowly counts as
                            ' unreachable for this check.
                            Dim repl = Pging.Send(Me.DbServer, 2)
                            Dim rStatus As IPStatus = repl.Status
                            status = (rStatus = IPStatus.Success)
                            If Not status Then Me._LastMsg = """Ping"" not sucessfull"
                        Catch ex As Exception
							Me._SvrIsReachable = False
							status = False
							Me._LastMsg = "Error on ""Ping"": [" & ex.GetType.Name & "] - " & ex.Message
                        End Try
                    Else
                        ' Without ping, the connection test alone decides.
                        status = True
                    End If
                    ' The connection step needs a successful ping or disabled ping; a pending Stop
                    ' skips it unless disposing has begun.
                    If status And ((Not Me._StopThread) Or Me.DoDisposing) Then
                        ' The connection is built once and reused across checks. Changed server or
                        ' credentials take effect only after it has been discarded.
                        If Me._CNN Is Nothing Then
                            With CNNStrBuilder
                                .DataSource = Me.DbServer
                                .IntegratedSecurity = Me.DbIntegratedSecurity
                                ' A 3-second connect timeout keeps each check short.
                                .ConnectTimeout = 3
                                If Not Me.DbIntegratedSecurity Then
                                    .UserID = Me.DbUserName
                                    .Password = Me.DbUserPassword
                                Else
                                    .UserID = String.Empty
                                    .Password = String.Empty
                                End If
                            End With
                            Me._CNN = New SqlClient.SqlConnection
                            Me._CNN.ConnectionString = CNNStrBuilder.ConnectionString
                        End If
						' StepNr records the last step reached and appears in the outer error
						' message; for example, a failed Open rethrows with StepNr 2, giving
						' "(2)".
						Dim StepNr As Integer = 0
						Try
							If (Me._CNN.State = ConnectionState.Closed) Then
								Try
									StepNr = 1
									Me._LastMsg = "Message ""Cnn-open"": state is """ & Me._CNN.State.ToString & """"
									Me._CNN.Open()
									Me._LastMsg = "Message ""Cnn-open"": Connection opened"
								Catch ex As Exception
									StepNr = 2
									Me._LastMsg = "Error on ""Cnn-open"": [" & ex.GetType.Name & "] - " & ex.Message
									Throw
								End Try
							End If
							' A broken connection is closed and reopened. Errors from Close are
							' only logged, while a failed reopen propagates to the outer handler.
							If (Me._CNN.State And ConnectionState.Broken) = ConnectionState.Broken Then
								Try
									StepNr = 3
									Me._LastMsg = "Message ""Cnn-broken"": state is """ & Me._CNN.State.ToString & """"
									Try
										StepNr = 4
										Me._CNN.Close()
									Catch ex As Exception
										Me._LastMsg = "Error on ""Cnn-broken"": [" & ex.GetType.Name & "] - " & ex.Message
									End Try
									Me._CNN.Open()
									Me._LastMsg = "Message ""Cnn-broken"": Connection opened"
								Catch ex As Exception
									StepNr = 5
									Me._LastMsg = "Error on ""Cnn-open"": [" & ex.GetType.Name & "] - " & ex.Message
									Throw
								End Try
							End If
							' State is tested bitwise for the Open flag.
							If (Me._CNN.State And ConnectionState.Open) = ConnectionState.Open Then

								If Me._NewConnCheck Then
									StepNr = 100
									Dim NewCnn As SqlClient.SqlCommand = Nothing
									Dim NewRdr As SqlClient.SqlDataReader = Nothing
									Try
										StepNr = 101
										NewCnn = New SqlClient.SqlCommand
										With NewCnn
											StepNr = 102
											.Connection = Me._CNN
											.CommandType = CommandType.Text
											.CommandTimeout = Me._NewConnCheckTimout
											.CommandText = "SELECT COUNT(*) FROM sys.databases"
											StepNr = 103
											NewRdr = .ExecuteReader
										End With
										StepNr = 104
										' COUNT(*) returns one row, so a result above 0 means at
										' least one database is visible to the login.
										NewRdr.Read()
										StepNr = 105
										Me._SvrIsReachable = (NewRdr.GetInt32(0) > 0)
										StepNr = 106
									Catch ex As Exception
										StepNr = 107
										Me._LastMsg &= " -> Error on ""read databases"": [" & ex.GetType.Name & "] - " & ex.Message
										Me._SvrIsReachable = False
									Finally
										StepNr = 108
										If Not NewRdr Is Nothing Then
											StepNr = 109
											NewRdr.Close()
										End If
										StepNr = 110
										If Not NewCnn Is Nothing Then
											StepNr = 111
											NewCnn.Dispose()
										End If
									End Try
								Else
									' access server and read the database-list
									Try
										Me._LastMsg = "Check server-access: "
										StepNr = 6
										Dim Databases As DataTable = Nothing
										' GetSchema("databases") returns one row per database
										' visible to the login, and zero rows counts as
										' unreachable.
										Databases = Me._CNN.GetSchema("databases")
										StepNr = 7
										Me._SvrIsReachable = (Databases.Rows.Count > 0)
										StepNr = 8
										If Not Me._SvrIsReachable Then
											Me._LastMsg &= ("Can't read databases" &
														  " from connection """ & Me.DbServer & """")
										Else
											' On success the trace is cleared, so LastMessage
											' stays empty while the server is healthy.
											Me._LastMsg = String.Empty
										End If

									Catch ex As Exception
										StepNr = 9
										Me._LastMsg &= " -> Error on ""read databases"": [" & ex.GetType.Name & "] - " & ex.Message
										Me._SvrIsReachable = False
									End Try
								End If
							Else
                                ' The connection is still not open after the steps above, so it is
                                ' discarded and the next check builds a fresh one. The nested Try
                                ' blocks keep going even if Dispose or Close throws.
                                Me._LastMsg = "Not connected to db-server """ & Me.DbServer & """"
								Me._SvrIsReachable = False
								StepNr = 10
								If Not Me._CNN Is Nothing Then
									Try
										StepNr = 11
										Me._CNN.Dispose()
									Catch ex As Exception
										Me._LastMsg &= " -> DISPOSE FAILED [" & ex.GetType.Name & "] - """ & ex.Message & """"
										Try
											StepNr = 12
											Me._CNN.Close()
										Catch ex3 As Exception
											Me._LastMsg &= " -> CLOSE2 FAILED [" & ex3.GetType.Name & "] - """ & ex3.Message & """"
										Finally
											Try
												StepNr = 13
												Me._CNN.Dispose()
											Catch ex2 As Exception
												Me._LastMsg &= " -> DISPOSE2 FAILED [" & ex2.GetType.Name & "] - """ & ex2.Message & """"
											End Try
										End Try
									End Try
									StepNr = 14
									Me._CNN = Nothing
								End If
							End If
						Catch ex As Exception
							' Any failure while opening or reopening discards the connection, so
							' the next check starts from a new SqlConnection.
							Me._SvrIsReachable = False
							Me._LastMsg &= " -->> Error on ""handle connection"" (" & StepNr.ToString & "): [" & ex.GetType.Name & "] - " & ex.Message
							If Not Me._CNN Is Nothing Then
								Try
									Me._CNN.Dispose()
								Catch exD As Exception
								End Try
								Me._CNN = Nothing
							End If
						End Try
                    Else
						Me._SvrIsReachable = False
                    End If
                    ' The time is taken after the check, so the interval runs from the end of one
                    ' check to the start of the next.
                    CheckedLastOn = Now
                    ' Non-empty messages get the "[CHECK]" prefix; an empty message stays empty.
                    If Not String.IsNullOrEmpty(Me._LastMsg) Then Me._LastMsg = "[CHECK] -> " & Me._LastMsg
                End If
                System.Threading.Thread.Sleep(10)
            Loop
        Catch thEx As System.Threading.ThreadAbortException
        Catch ex As Exception
			' Any other error ends the loop, and the worker goes on to the cleanup below.
			Me._LastMsg = "[CHECK] -> Error on ""worker loop"": [" &
						  ex.GetType.Name & "] - " & ex.Message
        End Try
		' Cleanup runs on every exit path. Clearing _Thrd at the end is what Stop waits for and
		' what IsWorking and ServerIsReachable read.
		If Not Me._CNN Is Nothing Then
			Try
				Me._CNN.Close()
			Catch ex As Exception
			End Try
			Try
				Me._CNN.Dispose()
			Catch ex As Exception
			End Try
			Me._CNN = Nothing
		End If
		Me._SvrIsReachable = False
		Me._Thrd = Nothing
	End Sub

#End Region 'Props/Functions

#Region "IDisposable Support"

	' IDisposable
	Public ReadOnly Property IsDisposed() As Boolean
		Get
			Return Me._disposedValue
		End Get
	End Property
	Public ReadOnly Property IsDisposing() As Boolean
		Get
			Return Me._IsDisposing
		End Get
	End Property
	Public ReadOnly Property DoDisposing() As Boolean
		Get
			' True from the moment Dispose begins; the worker loop tests it.
			Return (Me._IsDisposing Or Me._disposedValue)
		End Get
	End Property

	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		' Set before anything else, so the worker loop ends on its next pass.
		Me._IsDisposing = True
		If Not Me._disposedValue Then
			If disposing Then
				If Not Me._Thrd Is Nothing Then
					' After the abort, the loop polls every 5 ms for up to about 1.5 s until the
					' thread reports Aborted.
					Me._Thrd.Abort()
					Dim DisposeUntil As DateTime = Now
					Dim DispIntv As TimeSpan
					Dim isAborted As Boolean
					Do
						System.Threading.Thread.Sleep(5)
						isAborted = (CInt(Me._Thrd.ThreadState) And CInt(System.Threading.ThreadState.Aborted)) = System.Threading.ThreadState.Aborted
						DispIntv = Now.Subtract(DisposeUntil)
					Loop While Not (isAborted Or DispIntv.TotalMilliseconds > 1500)
				End If
				If Not Me._CNN Is Nothing Then
					' Close and Dispose errors are ignored, so Dispose itself does not throw from
					' here.
					SyncLock Me._CNN
						Try
							Me._CNN.Close()
						Catch ex As Exception
						End Try
						Try
							Me._CNN.Dispose()
						Catch ex As Exception
						End Try
					End SyncLock
				End If
			End If
		End If
		' Once this is set, every Start overload returns False with "Instance is disposed!".
		Me._disposedValue = True
	End Sub

	' This code added to correctly implement the disposable pattern.
	Public Sub Dispose() Implements IDisposable.Dispose
		' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
#End Region 'IDisposable Support

End Class
End Namespace
