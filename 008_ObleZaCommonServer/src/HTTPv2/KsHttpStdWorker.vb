' Provides a base HTTP worker that the host wires up by assigning delegates for sending bytes,
' reading the remote endpoint and requesting a stop, plus a logger and settings, through
' write-only properties. The default HandleRequest sends nothing and asks for the connection to be
' closed. Derived classes can override it and use the protected helpers, which push raw bytes or
' HTTP/1.1 chunked-transfer frames through the injected send delegate. Dispose only sets the state
' flags and writes a trace entry.
Imports System.IO
Imports ObleZa.Common.Server.Http

Namespace HTTPv2

    Public Class KsHttpStdWorker
        Implements IDisposable, IKsHttp2Worker

        'Delegates
        Protected _StopWrkrDel As BoolDlgte = Nothing
        ''' <summary>
        ''' Called as (buffer, offset, count) and returns whether the write succeeded. While it is
        ''' Nothing, every send helper returns False without sending.
        ''' </summary>
        Private _TcpSend As TcpSender
        Private _TcpRec As TcpReceiver
        ''' <summary>
        ''' Called with no arguments and returns the remote endpoint text. It is only read through
        ''' GetRemEP.
        ''' </summary>
        Private _TcpREP As StrngDlgte

        'interne Variablen
        Protected _IsWorking As Boolean = True
        ''' <summary>
        ''' Stays empty until HandleRequest fills it from the remote endpoint. Every log line uses
        ''' it as the source prefix.
        ''' </summary>
        Protected _InstanceID As String = ""
        Protected _Logger As KsTcpSvrCommLogWrapper = New KsTcpSvrCommLogWrapper
        Protected _Settings As KsSvrHttpSvrConfig

        ''' <summary>
        ''' The default returns True with RespSent False and CloseConn True, so the caller closes
        ''' the connection after this request without a response.
        ''' </summary>
        Public Overridable Function HandleRequest(Request As KsHttpRequest, ByRef NetStream As Stream, _
                                                  ByRef RespSent As Boolean, ByRef CloseConn As Boolean) As Boolean _
                                                    Implements IKsHttp2Worker.HandleRequest
            ' GetRemEP already catches its own exceptions, so this guard only protects the
            ' assignment itself.
            Try
                _InstanceID = GetRemEP()
            Catch ex As Exception
            End Try
            ' Built after the endpoint lookup so that later log entries carry the remote endpoint.
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
            Try
                RespSent = False
                CloseConn = True
                Return True
            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        Public ReadOnly Property IsWorking() As Boolean Implements IKsHttp2Worker.IsWorking
            Get
                Return _IsWorking
            End Get
        End Property

        WriteOnly Property Logger() As IKsHttpLogger Implements IKsHttp2Worker.Logger
            Set(ByVal value As IKsHttpLogger)
                ' Only the wrapper's HTTP logger is replaced; the wrapper instance created with
                ' the field stays in use.
                _Logger.LoggerHttp = value
            End Set
        End Property

        WriteOnly Property Settings() As KsSvrHttpSvrConfig Implements IKsHttp2Worker.Settings
            Set(ByVal value As KsSvrHttpSvrConfig)
                _Settings = value
            End Set
        End Property

        WriteOnly Property StopWorker() As BoolDlgte Implements IKsHttp2Worker.StopWorker
            Set(ByVal value As BoolDlgte)
                _StopWrkrDel = value
            End Set
        End Property

        WriteOnly Property TcpReceiver() As TcpReceiver Implements IKsHttp2Worker.TcpReceiver
            Set(ByVal value As TcpReceiver)
                _TcpRec = value
            End Set
        End Property

        WriteOnly Property TcpRemEP() As StrngDlgte Implements IKsHttp2Worker.TcpRemEP
            Set(ByVal value As StrngDlgte)
                _TcpREP = value
            End Set
        End Property

        WriteOnly Property TcpSender() As TcpSender Implements IKsHttp2Worker.TcpSender
            Set(ByVal value As TcpSender)
                _TcpSend = value
            End Set
        End Property

        ''' <summary>
        ''' Returns an empty string when no delegate is set or when the delegate throws, so callers
        ''' never see an exception from here.
        ''' </summary>
        Protected Function GetRemEP() As String
            Try
                If _TcpREP Is Nothing Then
                    Return String.Empty
                Else
                    Return _TcpREP()
                End If
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Sends the whole array in one call. A Nothing array throws on Data.Length, and the catch
        ''' turns that into a logged False.
        ''' </summary>
        Protected Function TcpSend(Data() As Byte) As Boolean
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
            Try
                Dim rRet As Boolean = True
                If _TcpSend Is Nothing Then
                    rRet = False
                    Return rRet
                Else
                    rRet = _TcpSend(Data, 0, Data.Length)
                    Return rRet
                End If
            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes one HTTP/1.1 chunk: the size in hex and CRLF, then the first Count bytes of Data,
        ''' then CRLF. For Count 300 the header is "12C" plus CRLF. Count 0 writes the terminating
        ''' "0" CRLF CRLF and ignores Data.
        ''' </summary>
        Protected Function TcpSendChunk(Data() As Byte, Count As Integer) As Boolean
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
            Try
                Dim rRet As Boolean = True
                If _TcpSend Is Nothing Then
                    rRet = False
                    Return rRet
                End If
                Dim obj As New System.Text.ASCIIEncoding
                Dim dat() As Byte = Nothing
                If Count = 0 Then
                    dat = obj.GetBytes("0" + vbCrLf + vbCrLf)
                    rRet = _TcpSend(dat, 0, dat.Length)
                    Return rRet
                Else
                    dat = obj.GetBytes(Count.ToString("X") + vbCrLf)
                    ' Each write runs only if the previous one succeeded, so a failure can leave a
                    ' partial chunk on the wire.
                    If _TcpSend(dat, 0, dat.Length) Then
                        If _TcpSend(Data, 0, Count) Then
                            dat = obj.GetBytes(vbCrLf)
                            rRet = _TcpSend(dat, 0, dat.Length)
                            Return rRet
                        Else
                            rRet = False
                            Return rRet
                        End If
                    Else
                        rRet = False
                        Return rRet
                    End If
                End If
            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same framing as TcpSendChunk, but a chunk extension ";" plus PrgChnkData.ToData follows
        ''' the hex size. For Count 16 the header reads "10;" followed by that data and CRLF.
        ''' </summary>
        Protected Function TcpSendChunk2(Data() As Byte, Count As Integer, PrgChnkData As KsHttpPrgrChnk) As Boolean
            Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
            Try
                Dim rRet As Boolean = True
                If _TcpSend Is Nothing Then
                    rRet = False
                    Return rRet
                End If
                ' ASCIIEncoding turns any non-ASCII character of the extension text into '?'.
                Dim obj As New System.Text.ASCIIEncoding
                Dim dat() As Byte = Nothing
                Dim pda As String = String.Empty
                If Not PrgChnkData Is Nothing Then
                    pda = ";" + PrgChnkData.ToData
                End If
                If Count = 0 Then
                    dat = obj.GetBytes("0" + pda + vbCrLf + vbCrLf)
                    rRet = _TcpSend(dat, 0, dat.Length)
                    Return rRet
                Else
                    dat = obj.GetBytes(Count.ToString("X") + pda + vbCrLf)
                    If _TcpSend(dat, 0, dat.Length) Then
                        If _TcpSend(Data, 0, Count) Then
                            dat = obj.GetBytes(vbCrLf)
                            rRet = _TcpSend(dat, 0, dat.Length)
                            Return rRet
                        Else
                            rRet = False
                            Return rRet
                        End If
                    Else
                        rRet = False
                        Return rRet
                    End If
                End If
            Catch ex As Exception
                _Logger.AddErrorEntry(sSrc, ex)
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Passes back whatever the injected stop delegate returns. It gives False when no delegate
        ''' is set or the delegate throws.
        ''' </summary>
        Protected Function ExternStop() As Boolean
            Try
                If Not _StopWrkrDel Is Nothing Then
                    Return _StopWrkrDel()
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function


#Region "Disposable implementation ..."

        Private disposedValue As Boolean = False

        Private _Disposing As Boolean = False

        ' IDisposable
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' This flag is set before the guard, so IsDisposing reports True from the first
            ' Dispose call onward, including repeated calls.
            _Disposing = True
            If Not Me.disposedValue Then
                Dim sSrc As String = KsSvrHelpers.GetSourceName(_InstanceID) + ": "
                _Logger.AddTraceEntry(sSrc + "Start dispose server """ + _InstanceID + """")
                If disposing Then
                End If

                ' Freigabe der nicht-verwalteten Ressourcen

            End If
            ' Set outside the guard, so a second Dispose call skips the trace entry but leaves the
            ' flag True.
            Me.disposedValue = True
        End Sub

#Region " IDisposable Support "
        ' Dieser Code wird von Visual Basic hinzugefügt, um Dispose() korrekt zu implementieren.
        Public Overloads Sub Dispose() Implements IDisposable.Dispose, IKsHttp2Worker.Dispose
            ' Löschen Sie diesen Code nicht. Fügen Sie oben Bereinigungscode in Dispose(ByVal disposing As Boolean) ein.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        Public ReadOnly Property IsDisposed() As Boolean Implements IKsHttp2Worker.IsDisposed
            Get
                Return disposedValue
            End Get
        End Property

        Public ReadOnly Property IsDisposing() As Boolean Implements IKsHttp2Worker.IsDisposing
            Get
                Return _Disposing
            End Get
        End Property

#End Region

    End Class

End Namespace
