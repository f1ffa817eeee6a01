Imports ObleZa.Net.Data.Http
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20

Namespace Clients.HTTP
  ''' <summary>
  ''' Second half of the HTTP client: construction, building the TCP connection from ConnData
  ''' (which also starts the worker thread for ping, connection check and reconnect) and reading
  ''' a response.
  ''' </summary>
  Partial Public Class KsHttpClient

    Public Sub New()
        _Logger = New KsCombinedLogWrapper
        _instanceID = "[" & Guid.NewGuid.ToString & "]"
        _UserAgent = cUsrAgnt
        _LoopWaitTime = 50
        _LoopOkWaitTime = 2
        _ConnExpireDate = DateTime.MaxValue
        _NextPingDate = DateTime.MaxValue
        _NextRetryPossible = DateTime.UtcNow
        _MyState = KsHttpConnStates.Initialized
    End Sub

    ''' <summary>
    ''' Opens a new connection with the settings of ConnData. On success the expiry of the
    ''' connection (ConnDuration) is set, a ping is scheduled when PingAfterConnect is set, and
    ''' the worker thread is started if it does not run.
    ''' </summary>
    Private Function pvtMakeConnection(ByVal IsReconnect As Boolean) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)
        Try
            If DoDisposing() Or _TcpCnnData Is Nothing Then Return False

            If _xConn IsNot Nothing Then
                _xConn.Dispose()
                _xConn = Nothing
            End If
            HandleConnState(KsHttpConnStates.Connecting)

            Dim NewConn As New KsTcpConnection
            With NewConn
                .ConnectingTimeOut = _TcpCnnData.TimeOutConnect
                .ReceiveTimeOut = _TcpCnnData.TimeOutReceive
                .SendTimeOut = _TcpCnnData.TimeOutSend
                .LingerTime = _TcpCnnData.LingerTime
                .TcpSendBufferSize = _TcpCnnData.SizeSendBuffer
                .RecFunctionVers = _xConnRecVers
                .ConnCheckType = _ConnCheckType
                If _dlgtChkConn IsNot Nothing Then
                    .ConnCheckFunctionDelegate = _dlgtChkConn
                Else
                    .ConnCheckFunctionDelegate = AddressOf Me.pvtHasConnection
                End If
                If Not .Connect(_TcpCnnData.Host, _TcpCnnData.Port, _TcpCnnData.UseSSL) Then
                    If .HasException Then
                        _Logger.AddTrnspMsg("Connect failed", _TcpCnnData.Host & ":" & _TcpCnnData.Port, .LastException, srcNme)
                    End If
                    .Dispose()
                    _NextRetryPossible = DateTime.UtcNow.AddSeconds(5)
                    HandleConnState(KsHttpConnStates.Disconnected)
                    Return False
                End If
            End With
            _xConn = NewConn
            _HadConn = True
            _ConnStartDate = DateTime.UtcNow
            _LastTransmit = _ConnStartDate
            If _TcpCnnData.ConnDuration > 0 Then
                _ConnExpireDate = _ConnStartDate.AddSeconds(_TcpCnnData.ConnDuration)
            Else
                _ConnExpireDate = DateTime.MaxValue
            End If
            If _PingAfterConnect Then _NextPingDate = DateTime.UtcNow
            HandleConnState(KsHttpConnStates.Connect)

            If Not ThreadIsWorking Then
                _MyThread = New Threading.Thread(AddressOf DoThreadWork)
                _MyThread.IsBackground = True
                _MyThread.Start()
            End If
            Return True
        Catch ex As Exception
            _Logger.AddError(ex, srcNme)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the answer to a sent request into Resp until it is complete. The wait ends after
    ''' TimeOutReceiveData ms without data. False on a receive error, a rejected block, a timeout
    ''' or an abort; the connection is then closed.
    ''' </summary>
    Private Function ReceiveResponse(ByRef Resp As KsHttpResponse, ByVal Method As KsHttpMethods, ByVal TranspID As String) As Boolean
        Dim srcNme As String = KsStdHelper.GetSourceName(_instanceID)
        Try
            HandleConnState(KsHttpConnStates.WaitForAnswer)
            Resp = New KsHttpResponse
            Resp.RequestMethod = Method
            Resp.DelegateProgressData64 = _dlgtEvtCtrlPrg
            Resp.DelegateCurrentData = _dlgtCrntData

            Dim dataBuff(cBffSize - 1) As Byte
            Dim dataLen As Integer = 0
            Dim RecvErr As Boolean = False
            Dim LastRecv As DateTime = DateTime.UtcNow
            _CrntUsedHttpTimeOut = _TcpCnnData.TimeOutReceiveData
            Do
                If _xConn.ReceiveData(dataBuff, 0, dataLen) Then
                    If dataLen > 0 Then
                        HandleConnState(KsHttpConnStates.Receiving)
                        LastRecv = DateTime.UtcNow
                        _LastTransmit = LastRecv
                        If Not Resp.AddData(dataBuff, dataLen) Then
                            RecvErr = True
                            _Logger.AddTrnspMsg("Received data rejected", TranspID, srcNme)
                        ElseIf _LoopOkWaitTime > 0 Then
                            Threading.Thread.Sleep(_LoopOkWaitTime)
                        End If
                    Else
                        Threading.Thread.Sleep(_LoopWaitTime)
                    End If
                Else
                    RecvErr = True
                    If _xConn.HasException Then _Logger.AddTrnspMsg("Receive-error", TranspID, _xConn.LastException, srcNme)
                End If
                If Not RecvErr AndAlso Not Resp.DataComplete AndAlso
                   DateTime.UtcNow.Subtract(LastRecv).TotalMilliseconds > _CrntUsedHttpTimeOut Then
                    RecvErr = True
                    _Logger.AddTrnspMsg("Data-timeout", TranspID, srcNme)
                End If
            Loop Until Resp.DataComplete Or RecvErr Or _Abort Or _AbortThread Or DoDisposing()

            If Not Resp.DataComplete Then
                _IsTransmitting = False
                Disconnect(False)
                Return False
            End If
            Return True
        Catch ex As Exception
            _Logger.AddTrnspMsg("Receive-error", TranspID, ex, srcNme)
            Return False
        End Try
    End Function

  End Class
End Namespace
