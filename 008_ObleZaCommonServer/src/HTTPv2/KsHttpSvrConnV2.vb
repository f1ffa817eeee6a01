' Serves one accepted TCP client as an HTTP connection on a background thread that the constructor
' starts once a socket, a worker and settings are all present. The thread's DoWork loop pulls
' bytes through TcpReceive and feeds them, Base64-encoded, into a fresh KsHttpRequest until it
' reports Complete or Corrupt. It then passes complete requests to the worker together with the
' work stream, and sends its own 500 or 400 response where the outcome calls for it. The worker
' gets delegates to TcpReceive, TcpSend, StopMyWork and TcpRemEndPoint, so it shares the lazily
' opened, optionally TLS, stream and the stop flag. Dispose raises _StopWork, waits for the thread
' to clear _MyThread, aborts it after one second, then calls Disconnect and disposes the worker.
Imports System.IO
Imports System.Net.Security
Imports System.Net.Sockets
Imports System.Security.Authentication
Imports System.Security.Cryptography.X509Certificates
Imports System.Threading

Imports ObleZa.Common.Server.Http

Namespace HTTPv2
	Public Class KsHttpSvrConnV2
		Implements IDisposable

#Region "DECLARATIONS IntFld"
		' internal fields
		Private _InstanceID As String = "Unknown"
		''' <summary>
		''' Logger wrapper shared by the constructor, the worker thread and Disconnect; it routes
		''' entries to the IKsHttpLogger passed in.
		''' </summary>
		Private _Logger As New KsTcpSvrCommLogWrapper
		''' <summary>
		''' Set only by Dispose. DoWork, the wait loop in TcpReceive and the worker (through
		''' StopMyWork) poll it to end their work.
		''' </summary>
		Private _StopWork As Boolean = False

		''' <summary>
		''' Runs DoWork. DoWork sets this to Nothing as its last step, and that is the signal
		''' Dispose waits for.
		''' </summary>
		Private _MyThread As Thread = Nothing
		''' <summary>
		''' Holds the last exception caught by the stream helpers, which report failure by returning
		''' False instead of throwing.
		''' </summary>
		Private _LastExcpt As Exception

		Private _TcpConn As TcpClient = Nothing
		''' <summary>
		''' While this is Nothing the streams are not open yet; TcpSend and TcpReceive test it to
		''' decide whether to call OpenStreams.
		''' </summary>
		Private _NwStream As NetworkStream = Nothing
		Private _SslStream As SslStream = Nothing
		''' <summary>
		''' The stream all reads and writes go through: the SslStream when _UseSSL is set, otherwise
		''' the NetworkStream itself.
		''' </summary>
		Private _WorkStream As Stream = Nothing
		Private _UseSSL As Boolean = False

		' some timeouts
		Private _LingerTime As Integer = 1000 ' in msec
		Private _ReceiveTimeOut As Integer = 3000 ' in msec
		Private _SendTimeOut As Integer = 3000 ' in msec
		Private _ConnTimeOut As Integer = 3000 ' in msec

		' tcp-connection statistics
		Private _TotalBytesSnd As Long
		''' <summary>
		''' Both counters are only increased, by the byte counts handled in TcpSend and TcpReceive.
		''' </summary>
		Private _TotalBytesRec As Long

		' state variables
		Private _IsConn As Boolean = False

		' Worker-Object
		Private _Worker As IKsHttp2Worker = Nothing

		' stream logging
		Private _Settings As KsSvrHttpSvrConfig = Nothing
		''' <summary>
		''' Created by DoWork only when streaming is enabled in the settings; it records Base64
		''' copies of the bytes received and sent.
		''' </summary>
		Private _ConnStreamer As KsStreamlogger = Nothing
#End Region

#Region "DECLARATIONS Constructor / Destructor"
		''' <summary>
		''' The worker is wired before the settings are checked. A missing worker causes Disconnect
		''' and Dispose, and a missing socket or missing settings causes Dispose; in each of these
		''' cases no thread is started.
		''' </summary>
		Public Sub New(ByVal xLogEng As IKsHttpLogger, ByVal TcpConn As TcpClient, ByVal UseSSL As Boolean, ByVal Settings As KsSvrHttpSvrConfig, ByVal Worker As IKsHttp2Worker)
			' Built before _InstanceID is taken from the socket, so error entries from this
			' constructor carry the "Unknown" source name.
			Dim _LogPrefix As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
			_Settings = Settings
			_Logger.LoggerHttp = xLogEng
			_TcpConn = TcpConn
			_UseSSL = UseSSL

			If (_TcpConn IsNot Nothing) Then
				' The remote endpoint text, address plus port, names this connection in log
				' entries and in RemoteEndPoint.
				_InstanceID = _TcpConn.Client.RemoteEndPoint.ToString
				_IsConn = _TcpConn.Connected

				_Worker = Worker
				If _Worker Is Nothing Then
					_Logger.AddErrorEntry(_LogPrefix, New ApplicationException("No valid worker-object!"))

					' close the connection properly
					Disconnect()
					' be sure to close and dispose of all resources
					Dispose()
					Return
				End If

				With _Worker
					.Logger = xLogEng
					' The worker reads and writes only through these delegates, so it uses the
					' same lazily opened stream and byte counters as DoWork.
					.TcpReceiver = New TcpReceiver(AddressOf TcpReceive)
					.TcpSender = New TcpSender(AddressOf TcpSend)
					' set user-defined stop callback
					.StopWorker = New BoolDlgte(AddressOf StopMyWork)
					' set callback for common tcp-layer
					.TcpRemEP = New StrngDlgte(AddressOf TcpRemEndPoint)
				End With
			Else
				_Logger.AddErrorEntry(_LogPrefix, New ApplicationException("No valid tcp-socket!"))
				Dispose()
				Return
			End If

			' check settings-object and Create new thread
			If _Settings Is Nothing Then
				_Logger.AddErrorEntry(_LogPrefix, New ApplicationException("No valid settings-object!"))
				Dispose()
			Else
				' Started last, after the settings check, so DoWork can read _Settings without
				' testing it for Nothing.
				_MyThread = New Thread(AddressOf Me.DoWork)
				_MyThread.IsBackground = True

				' Start thread
				_MyThread.Start()
			End If
		End Sub

#Region "IDISPOSABLE SUPPORT"
		' IDisposable
		Private disposedValue As Boolean = False		' To detect redundant calls
		''' <summary>
		''' Set at the start of Dispose. Disconnect reads it to skip flushing and the linger wait,
		''' and DoWork reads it to leave disconnecting to Dispose.
		''' </summary>
		Private _IsDisposing As Boolean = False

		' Dispose(disposing As Boolean) executes in two distinct scenarios.
		' If disposing equals true, the method has been called directly
		' or indirectly by a user's code. Managed and unmanaged resources
		' can be disposed.
		' If disposing equals false, the method has been called by the 
		' runtime from inside the finalizer and you should not reference 
		' other objects. Only unmanaged resources can be disposed.
		Protected Overridable Sub Dispose(ByVal disposing As Boolean)
			If Not Me.disposedValue Then
				_IsDisposing = True
				Dim _LogPrefix As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "

				If disposing Then
				End If

				' Polls every 10 ms for up to 1000 ms. TcpReceive leaves its wait loop as soon as
				' _StopWork is seen, but a worker busy inside HandleRequest notices the stop only
				' through StopMyWork.
				If Me._MyThread IsNot Nothing Then
					Try
						'***** Requires running thread-object! *****
						' Request thread stop
						Me._StopWork = True
						' wait for thread stop
						Dim _TimeBefore As DateTime = DateTime.UtcNow
						Do
							Thread.Sleep(10)
						Loop Until ((Me._MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(_TimeBefore).TotalMilliseconds > 1000))
						If Me._MyThread IsNot Nothing Then
							Me._Logger.AddTraceEntryHTTP(_LogPrefix & "Can't stop thread after 1 second! Try to abort!")
							Try
								' Fallback after the first second; a second 10 ms poll of up to
								' 1000 ms then checks whether DoWork cleared _MyThread.
								Me._MyThread.Abort()

								_TimeBefore = DateTime.UtcNow
								Do
									Thread.Sleep(10)
								Loop Until ((Me._MyThread Is Nothing) Or (DateTime.UtcNow.Subtract(_TimeBefore).TotalMilliseconds > 1000))

								If Me._MyThread Is Nothing Then
									Me._Logger.AddTraceEntryHTTP(_LogPrefix & "Connection stopped at second try!")
								Else
									Me._Logger.AddTraceEntryHTTP(_LogPrefix & "Not able to stop listener at second try (abort!)!")
								End If
							Catch ex As Exception
								Me._Logger.AddErrorEntry(_LogPrefix, ex)
							End Try
						Else
							Me._Logger.AddTraceEntryHTTP(_LogPrefix & "Connection stopped!")
						End If
					Catch ex As Exception
						Me._Logger.AddErrorEntry(_LogPrefix, ex)
					End Try
				End If

				' terminate tcp-connection
				Me.Disconnect()

				If Me._Worker IsNot Nothing Then
					Try
						Me._Worker.Dispose()
						Me._Worker = Nothing
					Catch ex As Exception
						Me._Logger.AddErrorEntry(_LogPrefix, ex)
					End Try
				End If
			End If

			' Placed outside the If, so it is set again on repeated calls; the cleanup above runs
			' only once.
			Me.disposedValue = True
		End Sub
		' This code added by Visual Basic to correctly implement the disposable pattern.
		Public Sub Dispose() Implements IDisposable.Dispose
			' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
			Dispose(True)
			GC.SuppressFinalize(Me)
		End Sub

		Public ReadOnly Property IsDisposed As Boolean
			Get
				Return Me.disposedValue
			End Get
		End Property

		Public ReadOnly Property IsDisposing As Boolean
			Get
				Return Me._IsDisposing
			End Get
		End Property
#End Region
#End Region

#Region "DECLARATIONS Properties"
		''' <summary>
		''' Disconnect clears _IsConn first, so this turns False at once even while the socket still
		''' reports Connected.
		''' </summary>
		Public ReadOnly Property IsConnected() As Boolean
			Get
				If _TcpConn Is Nothing Then
					Return False
				Else
					Return (_TcpConn.Connected And _IsConn)
				End If
			End Get
		End Property

		Public ReadOnly Property TotalBytesSent() As Long
			Get
				Return _TotalBytesSnd
			End Get
		End Property

		Public ReadOnly Property TotalBytesReceived() As Long
			Get
				Return _TotalBytesRec
			End Get
		End Property

		''' <summary>
		''' Captured in the constructor, so it stays readable after Disconnect, unlike
		''' TcpRemEndPoint, which returns "No Connection" by then.
		''' </summary>
		Public ReadOnly Property RemoteEndPoint() As String
			Get
				Return _InstanceID
			End Get
		End Property

		Public ReadOnly Property HasWorker() As Boolean
			Get
				Return (Me._Worker IsNot Nothing)
			End Get
		End Property

		Public ReadOnly Property Worker() As IKsHttp2Worker
			Get
				Return Me._Worker
			End Get
		End Property
#End Region

#Region "DECLARATIONS Methods"
		''' <summary>
		''' Order: flush the streams, linger, Shutdown, Socket.Disconnect(Reuse), socket Close,
		''' TcpClient.Close, then close the SSL, network and work streams and the stream logger.
		''' Each step has its own Try, so one failure is logged and the remaining steps still run.
		''' Both DoWork and Dispose call this method.
		''' </summary>
		Public Sub Disconnect(ByVal Reuse As Boolean)
			Dim _LogPrefix As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
			' Cleared before anything else so IsConnected reports False while the teardown is in
			' progress.
			_IsConn = False

			If (_TcpConn IsNot Nothing) Then
				If (_WorkStream IsNot Nothing) Then
					Try
						If Not (IsDisposed Or IsDisposing) Then _WorkStream.Flush()
					Catch ex As Exception
						_Logger.AddErrorEntry(_LogPrefix, ex)
					End Try
				End If

				If (_SslStream IsNot Nothing) Then
					Try
						If Not (IsDisposed Or IsDisposing) Then _SslStream.Flush()
					Catch ex As Exception
						_Logger.AddErrorEntry(_LogPrefix, ex)
					End Try
				End If

				If (_NwStream IsNot Nothing) Then
					Try
						If Not (IsDisposed Or IsDisposing) Then _NwStream.Flush()
					Catch ex As Exception
						_Logger.AddErrorEntry(_LogPrefix, ex)
					End Try
				End If

				Try
					' Sleeps _LingerTime in 10 ms steps, measured with local Now, before Shutdown;
					' this wait is skipped while disposing.
					If Not _IsDisposing Then
						' allow the tcp-stack to send any remaining bytes
						Dim _TimeBefore As DateTime = Now
						Do
							Thread.Sleep(10)
						Loop Until (Now.Subtract(_TimeBefore).TotalMilliseconds > _LingerTime)
					End If
					_TcpConn.Client.Shutdown(SocketShutdown.Both)

				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				Try
					_TcpConn.Client.Disconnect(Reuse)
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				Try
					If _IsDisposing Then
						_TcpConn.Client.Close()
					Else
						' Timeout in whole seconds, rounded up: 1000 ms gives Ceiling(1.0) = 1;
						' 1500 ms would give 2.
						_TcpConn.Client.Close(CInt(System.Math.Ceiling(_LingerTime / 1000.0)))
					End If
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				Try
					' close tcp-client
					_TcpConn.Close()
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				' Clearing the field makes a second Disconnect skip every socket step above.
				_TcpConn = Nothing
			End If

			' close SSL-stream and suppress exceptions
			If (_SslStream IsNot Nothing) Then
				Try
					_SslStream.Close()
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				Try
					' close SSL-stream and suppress exceptions
					_SslStream.Dispose()
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				_SslStream = Nothing
			End If

			' close TCP-stream and suppress exceptions
			If (_NwStream IsNot Nothing) Then
				Try
					_NwStream.Close()
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				Try
					_NwStream.Dispose()
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				_NwStream = Nothing
			End If

			' _WorkStream is one of the two streams already closed above, so this closes it again
			' and logs any error.
			If (_WorkStream IsNot Nothing) Then
				Try
					_WorkStream.Close()
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
				Try
					_WorkStream.Dispose()
				Catch ex As Exception
					_Logger.AddErrorEntry(_LogPrefix, ex)
				End Try
			End If

			' Unlike the other close steps, errors from the stream logger are swallowed without a
			' log entry.
			If _ConnStreamer IsNot Nothing Then
				Try
					_ConnStreamer.Close()
				Catch ex As Exception
				End Try
				Try
					_ConnStreamer.Dispose()
				Catch ex As Exception
				End Try
			End If

			_Logger.AddTraceEntryHTTP(_LogPrefix & "TCP-Connection closed!")
		End Sub
		''' <summary>
		''' Socket.Disconnect(False): the socket is not kept for reuse.
		''' </summary>
		Public Sub Disconnect()
			Disconnect(False)
		End Sub

		''' <summary>
		''' Thread body: one outer iteration per request. Receive exceptions end the loop, and the
		''' connection is closed afterwards unless Dispose is already doing it.
		''' </summary>
		Private Sub DoWork()
			Dim _LogPrefix As String = KsSvrHelpers.GetSourceName(_InstanceID) & ": "
			' Set True when the connection must end after the current request: by the action
			' timeout, by a failed send, or by the worker through the ByRef argument of
			' HandleRequest.
			Dim _DelayBase As Boolean = False
			Dim _MsgReceiveState As KsMsgReceiveState = KsMsgReceiveState.NoData

			Try

				' save time of (re)connection
				Dim _StartTime As DateTime = DateTime.UtcNow
				Dim _ActionTimeout As Integer = _Settings.ConnParamsMain.GenActionTimeOut

				' 10 KiB buffer; each TcpReceive call fills it from offset 0, so one chunk is at
				' most 10240 bytes.
				Dim _TempBuff As Byte() = New Byte(10240 - 1) {}
				Dim _ReceivedBytes As Integer = 0

				' The streaming file name is the remote endpoint text with every '.' and ':'
				' replaced by '_', so address and port become one underscore-joined name.
				If _Settings.SvrConnsUseStreaming Then
					' Open Connection-file
					_ConnStreamer = New KsStreamlogger(_Settings.SvrConnsStreamingDir, "", _Settings.SvrConnsStreamerReopen)
					Dim _ConnStmFn As String
					_ConnStmFn = _TcpConn.Client.RemoteEndPoint.ToString
					_ConnStmFn = _ConnStmFn.Replace(".", "_")
					_ConnStmFn = _ConnStmFn.Replace(":", "_")
					_ConnStreamer.FileName = _ConnStmFn
					_ConnStreamer.Open()
				End If

				' working loop
				Do
					' A new request object per outer iteration, so leftover state from a corrupt
					' or finished request is never carried into the next one.
					Dim _NewRequest As New KsHttpRequest

					_MsgReceiveState = KsMsgReceiveState.NoData
					Do
						' Receive data
						If TcpReceive(_TempBuff, 0, _ReceivedBytes) AndAlso _ReceivedBytes > 0 Then
							' The parser receives text, not bytes; the state it returns after each
							' chunk decides whether the inner loop keeps reading.
							_MsgReceiveState = _NewRequest.AddReceivedData(Convert.ToBase64String(_TempBuff, 0, _ReceivedBytes))
						Else
							Dim _TimeSpan As TimeSpan = DateTime.UtcNow.Subtract(_StartTime)
							' GenActionTimeOut is compared with TotalSeconds, so it is in seconds.
							' It is checked only when TcpReceive returns False or no bytes, and it is measured
							' from connect or from the last handled request.
							If _TimeSpan.TotalSeconds > _ActionTimeout Then
								_DelayBase = True
								Me._Logger.AddTraceEntryHTTP(_LogPrefix & "ACTION-TIMEOUT! - Will close connection!")
							End If
						End If

					Loop Until (_StopWork Or _DelayBase Or _MsgReceiveState = KsMsgReceiveState.Corrupt Or _MsgReceiveState = KsMsgReceiveState.Complete)
					' Stop and timeout skip any response. Otherwise a Complete state goes to the
					' worker and a Corrupt state gets a 400 response.
					If (Not _StopWork) And (Not _DelayBase) Then
						If _MsgReceiveState = KsMsgReceiveState.Complete Then

							' process request
							Dim _DisconnReq As Boolean = False
							' When HandleRequest returns True without setting _DisconnReq, a 500
							' response is still sent here, with keep-alive only if the worker left
							' _DelayBase False.
							If _Worker.HandleRequest(_NewRequest, _WorkStream, _DisconnReq, _DelayBase) Then
								If Not _DisconnReq Then
									Dim _Response As New KsHttpResponse
									With _Response
										.StatusCode = 500
										.StatusMsg = "Internal error - worker couldn't process request-data"
										.KeepAlive = Not _DelayBase
									End With

									' send response
									If Not TcpSend(_Response.ToTransportData) Then
										Me._Logger.AddErrorEntry(_LogPrefix, New ApplicationException("Sending response (conn ""rsp1"") FAILED!"))
										' cancel connection
										_DelayBase = True
									End If
								End If
							Else
								' When HandleRequest returns False, the 500 response always
								' carries KeepAlive False. The loop continues only if _DelayBase
								' stays False.
								If Not _DisconnReq Then
									Dim _Response As New KsHttpResponse
									With _Response
										.StatusCode = 500
										.StatusMsg = "Internal error - worker couldn't handle request"
										.KeepAlive = False
									End With

									' send response
									If Not TcpSend(_Response.ToTransportData) Then
										Me._Logger.AddErrorEntry(_LogPrefix, New ApplicationException("Sending response (conn ""rsp2"") FAILED!"))
										' cancel connection
										_DelayBase = True
									End If
								End If
							End If

						ElseIf _MsgReceiveState = KsMsgReceiveState.Corrupt Then

							' After the 400 response the outer loop starts over with a fresh
							' request object and the same connection.
							If Not _StopWork Then
								' send bad request response
								Dim _Response As New KsHttpResponse
								With _Response
									.StatusCode = 400
									.StatusMsg = "Internal error - can not decode request"
									.KeepAlive = Not _DelayBase
								End With

								' send response
								If Not TcpSend(_Response.ToTransportData) Then
									Me._Logger.AddErrorEntry(_LogPrefix, New ApplicationException("Sending response (conn ""rsp3"") FAILED!"))
									' cancel connection
									_DelayBase = True
								End If
							End If
						End If
						_StartTime = DateTime.UtcNow
					End If
				Loop Until (_StopWork Or _DelayBase)

			Catch ex As Exception
				' Any exception thrown inside the loop lands here, ends the thread's work, and
				' then falls through to the disconnect below.
				Me._Logger.AddErrorEntry(_LogPrefix, ex)
				' Laufzeitfehler
			End Try

			' While Dispose runs, it calls Disconnect itself after the thread wait, so the thread
			' does not tear the connection down concurrently.
			If (Not _IsDisposing) And (Not IsDisposed) Then
				' Disconnect
				Disconnect()
			End If

			' Last step; Dispose's wait loop polls this field to learn that the thread has
			' finished.
			_MyThread = Nothing
		End Sub

#Region "TCP-STREAM SUPPORT"
		''' <summary>
		''' Handed to the worker as a BoolDlgte, so long worker operations can poll the same stop
		''' flag that Dispose sets.
		''' </summary>
		Private Function StopMyWork() As Boolean
			Return _StopWork
		End Function

		''' <summary>
		''' Opened lazily on the first send or receive, on whichever thread makes that call. With
		''' SSL it runs the TLS handshake using the server certificate from the settings, no client
		''' certificate, TLS 1.2 only and a revocation check.
		''' </summary>
		Private Function OpenStreams() As Boolean
			Dim _Result As Boolean = True
			_LastExcpt = Nothing

			Dim _RemoteIP As String
			Dim _PortIndex As Integer
			Try
				' IP-Adresse und Port des Servers ausstanzen
				_RemoteIP = _TcpConn.Client.RemoteEndPoint.ToString()
				_PortIndex = _RemoteIP.LastIndexOf(":")
				If _PortIndex > -1 Then _RemoteIP = _RemoteIP.Substring(0, _PortIndex)

				' Verbindung öffnen
				_NwStream = _TcpConn.GetStream()

				If _UseSSL Then
					_SslStream = New SslStream(_NwStream, False)
					_SslStream.AuthenticateAsServer(CType(_Settings.ConnSvrMainX509, X509Certificate), False, SslProtocols.Tls12, True)
					_WorkStream = _SslStream
				Else
					_WorkStream = _NwStream
				End If
			Catch ex As Exception
				_LastExcpt = ex
				_Result = False
			End Try

			Return _Result
		End Function

		''' <summary>
		''' Writes the whole array. Unlike the offset overload, it does not copy the data to the
		''' stream logger.
		''' </summary>
		Private Function TcpSend(ByVal Data As Byte()) As Boolean
			Dim _Result As Boolean = True
			Try
				If _NwStream Is Nothing Then
					' lazy opening of the stream in the runtime-thread
					If Not OpenStreams() Then
						_Result = False
						Exit Try
					End If
				End If

				_WorkStream.Write(Data, 0, Data.Length)
				_TotalBytesSnd += Data.Length
			Catch excpt As Exception
				_LastExcpt = excpt
				_Result = False
			End Try

			Return _Result
		End Function

		''' <summary>
		''' Used as the worker's TcpSender. Besides writing Count bytes from Offset, it appends
		''' their Base64 copy to the stream logger when one is open.
		''' </summary>
		Private Function TcpSend(ByVal Data As Byte(), ByVal Offset As Integer, ByVal Count As Integer) As Boolean
			Dim _Result As Boolean = True
			Try
				If _NwStream Is Nothing Then
					' lazy opening of the stream in the runtime-thread
					If Not OpenStreams() Then
						_Result = False
						Exit Try
					End If
				End If

				_WorkStream.Write(Data, Offset, Count)
				_TotalBytesSnd += Count

				If Not _ConnStreamer Is Nothing Then _ConnStreamer.OutAppendData(Convert.ToBase64String(Data, Offset, Count), True)
			Catch excpt As Exception
				_LastExcpt = excpt
				_Result = False
			End Try

			Return _Result
		End Function

		''' <summary>
		''' Returns True with Received = 0 when nothing arrives within about 250 ms; DoWork treats
		''' that as an idle round and checks its timeout. Returns False when the streams cannot be
		''' opened, on an exception, or when a stop is requested. Each read asks for up to
		''' Data.Length bytes.
		''' </summary>
		Private Function TcpReceive(ByRef Data As Byte(), ByVal Offset As Integer, ByRef Received As Integer) As Boolean
			Dim _Result As Boolean = True
			_LastExcpt = Nothing

			Try
				If _NwStream Is Nothing Then
					' lazy opening of the stream in the runtime-thread
					If Not OpenStreams() Then
						_Result = False
						Exit Try
					End If
				End If

				' Data already buffered is read at once. Otherwise reads are retried every 10 ms
				' until bytes arrive, 250 ms pass, or a stop is requested. Without SSL a read is
				' tried only when the socket is readable; the TLS stream may hold decrypted bytes the
				' socket no longer shows, so with SSL it is always read.
				If _TcpConn.Available > 0 Then
					Received = _WorkStream.Read(Data, Offset, Data.Length)
					_TotalBytesRec += Received

					If Not _ConnStreamer Is Nothing Then _ConnStreamer.InpAppendData(Convert.ToBase64String(Data, Offset, Received), True)
				Else
					Dim _TimeBefore As DateTime = DateTime.UtcNow
					Received = 0
					Do
						Thread.Sleep(10)
						If (Not _StopWork) AndAlso (_UseSSL OrElse _TcpConn.Client.Poll(0, SelectMode.SelectRead)) Then
							Received = _WorkStream.Read(Data, Offset, Data.Length)
							_TotalBytesRec += Received
							If Not _ConnStreamer Is Nothing Then _ConnStreamer.InpAppendData(Convert.ToBase64String(Data, Offset, Received), True)
						End If
					Loop Until ((Received > 0) Or (DateTime.UtcNow.Subtract(_TimeBefore).TotalMilliseconds > 250) Or (_StopWork))
					' False on stop even if bytes were read in this call; DoWork's AndAlso then
					' leaves those bytes unparsed.
					If _StopWork Then
						_Result = False
						Exit Try
					End If
				End If

			Catch excpt As Exception
				_LastExcpt = excpt
				_Result = False
			End Try
			Return _Result
		End Function

		''' <summary>
		''' Accepts only when SslPolErr is None. Each of the three remote-certificate flags makes it
		''' reject and adds text to _wrnMessage; an exception also yields False.
		''' </summary>
		Private Function ValidateSslServerCert(ByVal Sender As Object, ByVal Cert As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal Chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal SslPolErr As System.Net.Security.SslPolicyErrors) As Boolean
			Dim _Result As Boolean
			Dim _wrnMessage As String
			Try
				_LastExcpt = Nothing
				If SslPolErr = SslPolicyErrors.None Then
					' No certificate errors
					_Result = True
				Else
					_wrnMessage = String.Empty
					_Result = True
					If (SslPolErr And SslPolicyErrors.RemoteCertificateChainErrors) = SslPolicyErrors.RemoteCertificateChainErrors Then
						_wrnMessage &= "RemoteCertChainError | "
						_Result = False
					End If
					If (SslPolErr And SslPolicyErrors.RemoteCertificateNameMismatch) = SslPolicyErrors.RemoteCertificateNameMismatch Then
						_wrnMessage &= "RemoteCertNameMismatch | " & vbCrLf
						_Result = False
					End If
					If (SslPolErr And SslPolicyErrors.RemoteCertificateNotAvailable) = SslPolicyErrors.RemoteCertificateNotAvailable Then
						_wrnMessage &= "RemoteCertNotAvailable | " & vbCrLf
						_Result = False
					End If
				End If

			Catch ex As Exception
				_LastExcpt = ex
				_Result = False
			End Try
			Return _Result
		End Function

		''' <summary>
		''' Used as the worker's TcpRemEP: the live endpoint text, "No Connection" once IsConnected
		''' is False, or "ERROR" if reading the endpoint throws.
		''' </summary>
		Private Function TcpRemEndPoint() As String
			Dim _Result As String

			' catch exceptions
			Try
				If Not IsConnected Then
					_Result = "No Connection"
					Return _Result
				End If

				' regular execution
				_Result = _TcpConn.Client.RemoteEndPoint.ToString

			Catch ex As Exception
				' intercept any exception
				_Result = "ERROR"
			End Try

			Return _Result
		End Function
#End Region

#End Region
	End Class
End Namespace
