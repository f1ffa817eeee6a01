' Wraps a KsHttpTcpAsyncClient in a blocking call: MakeHttpRequest hands a request to the
' connection, then polls its channel state every 10 ms until it sees a finishing state, a complete
' response or an abort. While waiting, about once per second it raises SendProgress,
' ReceiveProgress or WaitForAnswer, depending on the current state. The busy and abort flags are
' shared between the caller and the polling loop, and both are cleared when a request ends. The
' connection starts in the constructor and is stopped with Stop(3) on Dispose or finalization.
Imports ObleZa.Common.Server.Http

Namespace Http
Public Class KsHttpClient
    Implements IDisposable

    ''' <summary>
    ''' The single connection behind every request; the field initializer runs before either
    ''' constructor body, so it exists before Start. After Dispose it is Nothing, so TimeOut and
    ''' UseSSL throw, while MakeHttpRequest catches the failure.
    ''' </summary>
    Private _HttpConn As KsHttpTcpAsyncClient = New KsHttpTcpAsyncClient("", "", "", 10)
    Private _IsBussy As Boolean = False
    ''' <summary>
    ''' Only reset in a request's Finally, so a value set while idle ends the next request after its
    ''' first 10 ms poll.
    ''' </summary>
    Private _Abbort As Boolean = False

    Public Event SendProgress As KsSvrClientProgressEventHandler
    Public Event ReceiveProgress As KsSvrClientProgressEventHandler
    Public Event WaitForAnswer As KsSvrClientProgressEventHandler

    Public Sub New()
        _HttpConn.Start()
    End Sub
    Public Sub New(ByVal xUseSSL As Boolean)
        _HttpConn.UseSSL = xUseSSL
        _HttpConn.Start()
    End Sub

    ''' <summary>
    ''' Passes through to RespTimeOut, which is also the second value of every WaitForAnswer event.
    ''' </summary>
    Public Property TimeOut() As Integer
        Get
            Return _HttpConn.RespTimeOut
        End Get
        Set(ByVal value As Integer)
            _HttpConn.RespTimeOut = value
        End Set
    End Property

    Public ReadOnly Property IsBussy() As Boolean
        Get
            Return _IsBussy
        End Get
    End Property

    ''' <summary>
    ''' Returns a response only when RespDataState reached ReceivingComplete; a rejected send,
    ''' timeout, closed connection, error, abort or exception yields Nothing.
    ''' </summary>
    Public Function MakeHttpRequest(ByVal Request As KsHttpRequest) As KsHttpResponse

        Dim StartTime As Date = Now
        MakeHttpRequest = Nothing
        Try
            _IsBussy = True
            If _HttpConn.SendRequest(Request) Then
                Dim TestTime As Date = Now
                Dim WaitTime As TimeSpan
                Dim ResponseStart As Date
                Do
                    ' The sleep sets the polling grain; events fire only when more than 1000 ms
                    ' have passed since TestTime, which is then reset, so each state reports at
                    ' most about once per second.
                    System.Threading.Thread.Sleep(10)
                    WaitTime = Now.Subtract(TestTime)
                    If WaitTime.TotalMilliseconds > 1000 Then
                        If _HttpConn.ChannelState = KsHttpClntChannelStates.SendingRequest Then
                            RaiseEvent SendProgress(Me, New KsSvrClientProgressEventArgs(_HttpConn.SendProg.Current, _HttpConn.SendProg.Total))
                        End If
                        If _HttpConn.ChannelState = KsHttpClntChannelStates.ReceivingResponse Then
                            RaiseEvent ReceiveProgress(Me, New KsSvrClientProgressEventArgs(_HttpConn.SendProg.Current, _HttpConn.SendProg.Total))
                        End If
                        If _HttpConn.ChannelState = KsHttpClntChannelStates.WaitForResponse Then
                            ' An unassigned Date is in year 1, so a year below 2000 means the wait
                            ' start is not yet stamped; it is set on the first WaitForResponse
                            ' report and then kept.
                            If ResponseStart.Year < 2000 Then ResponseStart = Now
                            ' Reports whole seconds waited against the timeout; e.g. 3.4 s into
                            ' the wait with RespTimeOut 30 gives 3 and 30.
                            RaiseEvent WaitForAnswer(Me, New KsSvrClientProgressEventArgs(CInt(Now.Subtract(ResponseStart).TotalSeconds), _HttpConn.RespTimeOut))
                        End If
                        TestTime = Now
                    End If
                Loop Until _HttpConn.ChannelState = KsHttpClntChannelStates.ReceivingComplete Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.ReceivingTimeOut Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.ConnectionClosing Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.ConnectionClosed Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.xError Or _
                            _HttpConn.RespDataState = KsHttpClntChannelStates.ReceivingComplete Or _Abbort
                ' The loop also exits on timeout, close, error or abort, so only this state yields
                ' a result.
                If _HttpConn.RespDataState = KsHttpClntChannelStates.ReceivingComplete Then
                    MakeHttpRequest = _HttpConn.LastResponse.MyClone
                End If
            End If
        Catch ex As Exception
            MakeHttpRequest = Nothing
        Finally
            ' Cleared in Finally so an abort never carries into the next call and IsBussy drops
            ' even when an exception escapes.
            _Abbort = False
            _IsBussy = False
        End Try
    End Function
    ''' <summary>
    ''' Same wait loop, but reports the final state: Response starts as an empty KsHttpResponse and
    ''' is replaced only by a complete response.
    ''' </summary>
    Public Function MakeHttpRequest(ByVal Request As KsHttpRequest, ByRef Response As KsHttpResponse) As KsHttpClntChannelStates

        Dim StartTime As Date = Now
        Try
            Response = New KsHttpResponse
            _IsBussy = True
            If _HttpConn.SendRequest(Request) Then
                Dim TestTime As Date = Now
                Dim WaitTime As TimeSpan
                Dim ResponseStart As Date
                Do
                    System.Threading.Thread.Sleep(10)
                    WaitTime = Now.Subtract(TestTime)
                    If WaitTime.TotalMilliseconds > 1000 Then
                        If _HttpConn.ChannelState = KsHttpClntChannelStates.SendingRequest Then
                            RaiseEvent SendProgress(Me, New KsSvrClientProgressEventArgs(_HttpConn.SendProg.Current, _HttpConn.SendProg.Total))
                        End If
                        If _HttpConn.ChannelState = KsHttpClntChannelStates.ReceivingResponse Then
                            RaiseEvent ReceiveProgress(Me, New KsSvrClientProgressEventArgs(_HttpConn.SendProg.Current, _HttpConn.SendProg.Total))
                        End If
                        If _HttpConn.ChannelState = KsHttpClntChannelStates.WaitForResponse Then
                            If ResponseStart.Year < 2000 Then ResponseStart = Now
                            RaiseEvent WaitForAnswer(Me, New KsSvrClientProgressEventArgs(CInt(Now.Subtract(ResponseStart).TotalSeconds), _HttpConn.RespTimeOut))
                        End If
                        TestTime = Now
                    End If
                Loop Until _HttpConn.ChannelState = KsHttpClntChannelStates.ReceivingComplete Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.ReceivingTimeOut Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.ConnectionClosing Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.ConnectionClosed Or _
                            _HttpConn.ChannelState = KsHttpClntChannelStates.xError Or _
                            _HttpConn.RespDataState = KsHttpClntChannelStates.ReceivingComplete Or _Abbort
                If _HttpConn.RespDataState = KsHttpClntChannelStates.ReceivingComplete Then
                    Response = _HttpConn.LastResponse.MyClone
                End If
                ' Reports RespDataState, not ChannelState; if SendRequest returns False this is
                ' skipped and the enum's default value is returned.
                MakeHttpRequest = _HttpConn.RespDataState
            End If
        Catch ex As Exception
            ' Any exception, including use after Dispose, maps to xError with an empty response.
            MakeHttpRequest = KsHttpClntChannelStates.xError
            Response = New KsHttpResponse
        Finally
            _Abbort = False
            _IsBussy = False
        End Try
    End Function

    ''' <summary>
    ''' Setting True from another thread or a progress handler makes the running request stop
    ''' polling on its next pass.
    ''' </summary>
    Public Property Abbort() As Boolean
        Get
            Return _Abbort
        End Get
        Set(ByVal value As Boolean)
            _Abbort = value
        End Set
    End Property

    Public Property UseSSL() As Boolean
        Get
            Return _HttpConn.UseSSL
        End Get
        Set(ByVal value As Boolean)
            _HttpConn.UseSSL = value
        End Set
    End Property


    Protected Overrides Sub Finalize()
        Try
            _HttpConn.Stop(3)
            _HttpConn = Nothing
        Catch ex As Exception

        End Try
        MyBase.Finalize()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' Dient zur Erkennung redundanter Aufrufe.

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes repeated calls stop the connection only once.
        If Not Me.disposedValue Then
            If disposing Then
                _HttpConn.Stop(3)
                _HttpConn = Nothing
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Dieser Code wird von Visual Basic hinzugefügt, um die Disposable-Methoden korrekt zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in der obigen Dispose(ByVal disposing As Boolean)-Methode ein.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
End Namespace
