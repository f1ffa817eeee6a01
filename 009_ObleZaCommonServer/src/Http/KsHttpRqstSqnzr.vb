' Runs queued HTTP requests one after another, retrying those that come back with a non-2xx
' status. Callers wrap a KsHttpRequest in a KsHttpRqstSqnzrItem through AddRequest or AddItem and
' keep the returned ItemID. HandleData then takes items from the shared queue and sends each
' through one reused KsHttpTcpClient. SetResponse moves each item to Ready, Retry or ReadyFailure,
' and Retry items go back to the end of the queue. Items can also be deep-copied or carried as
' Base64 text through BinaryFormatter.
Imports System.Threading
Imports ObleZa.Common.Server.Tcp
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Namespace Http
#Region " Classes "

    ''' <summary>
    ''' Holds a status code and message pair; both constructors leave the code at zero and the
    ''' message empty unless given.
    ''' </summary>
    <Serializable()> _
    Public Class KsHttpRastSqnzrRespData

        Private _StatusCode As Integer = 0
        Private _StatusMsg As String = String.Empty


#Region " New() "
        Public Sub New()
        End Sub

        Public Sub New(ByVal Code As Integer, ByVal Msg As String)
            StatusCode = Code
            StatusMessage = Msg
        End Sub
#End Region

#Region " Status "
        Public Property StatusCode() As Integer
            Get
                Return _StatusCode
            End Get
            Set(ByVal value As Integer)
                _StatusCode = value
            End Set
        End Property

        Public Property StatusMessage() As String
            Get
                Return _StatusMsg
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string, so Trim
                ' cannot fail on a null message.
                _StatusMsg = (String.Empty + value).Trim
            End Set
        End Property
#End Region

    End Class

    ''' <summary>
    ''' Wraps one request with its retry budget, its last response and its processing state; Retries
    ''' and HoldResponse are fixed once Request has been assigned.
    ''' </summary>
    <Serializable()> _
    Public Class KsHttpRqstSqnzrItem

        ''' <summary>
        ''' Each new instance gets a fresh GUID string, but a serialized copy keeps the original ID
        ''' because the field is serialized with the item.
        ''' </summary>
        Private _ItemID As String = System.Guid.NewGuid.ToString
        Private _Rqst As KsHttpRequest = Nothing
        Private _Resp As KsHttpResponse = Nothing
        Private _Retries As Integer = 3
        ''' <summary>
        ''' Counts down from _Retries as responses arrive; it is copied from _Retries only when
        ''' Request is first set.
        ''' </summary>
        Private _CrntRetries As Integer = 0
        Private _HoldResp As Boolean = False
        Private _LastResponse As Date = New Date(662380416000000000L)
        Private _State As KsHttpRqstSqnzrItemState = KsHttpRqstSqnzrItemState.Initialized
        Private _ColRsp As New Collection


#Region " New() "
        Public Sub New()
        End Sub
        Public Sub New(ByVal Reqst As KsHttpRequest)
            Request = Reqst
        End Sub
        Public Sub New(ByVal xRetries As Integer)
            Retries = xRetries
        End Sub
        ''' <summary>
        ''' Retries is set before Request here because the Retries setter ignores values once a
        ''' request is present.
        ''' </summary>
        Public Sub New(ByVal xRetries As Integer, ByVal Reqst As KsHttpRequest)
            Retries = xRetries
            Request = Reqst
        End Sub

        Public Sub New(ByVal Hold As Boolean, ByVal Reqst As KsHttpRequest)
            HoldResponse = Hold
            Request = Reqst
        End Sub
        Public Sub New(ByVal Hold As Boolean, ByVal xRetries As Integer)
            Retries = xRetries
            HoldResponse = Hold
        End Sub
        Public Sub New(ByVal xRetries As Integer, ByVal Hold As Boolean, ByVal Reqst As KsHttpRequest)
            Retries = xRetries
            HoldResponse = Hold
            Request = Reqst
        End Sub
#End Region

#Region " Request "
        ''' <summary>
        ''' Write-once: only the first non-Nothing assignment is stored, and it snapshots _Retries
        ''' into the remaining-retries counter.
        ''' </summary>
        Public Property Request() As KsHttpRequest
            Get
                Return _Rqst
            End Get
            Set(ByVal value As KsHttpRequest)
                If _Rqst Is Nothing Then
                    _Rqst = value
                    _CrntRetries = _Retries
                End If
            End Set
        End Property
        Public ReadOnly Property ItemID() As String
            Get
                Return _ItemID
            End Get
        End Property
#End Region

#Region " Response "
        Public ReadOnly Property LastResponse() As KsHttpResponse
            Get
                Return _Resp
            End Get
        End Property
#End Region

#Region " Retries "
        Public Property Retries() As Integer
            Get
                Return _Retries
            End Get
            Set(ByVal value As Integer)
                ' Changes are ignored after a request is attached, so the retry budget already
                ' copied into _CrntRetries stays consistent; values are clamped, e.g. -5 gives 0
                ' and 25 gives 20.
                If _Rqst Is Nothing Then
                    Select Case value
                        Case Is < 0
                            _Retries = 0
                        Case Is > 20
                            _Retries = 20
                        Case Else
                            _Retries = value
                    End Select
                End If
            End Set
        End Property
        Public Property HoldResponse() As Boolean
            Get
                Return _HoldResp
            End Get
            Set(ByVal value As Boolean)
                If _Rqst Is Nothing Then _HoldResp = value
            End Set
        End Property
        ''' <summary>
        ''' Reaches 0 as soon as a 2xx arrives, and can go to -1 when Retries was 0 and the first
        ''' response is not a 2xx.
        ''' </summary>
        Public ReadOnly Property RetriesLeft() As Integer
            Get
                Return _CrntRetries
            End Get
        End Property
#End Region

#Region " State "
        Public ReadOnly Property ItemState() As KsHttpRqstSqnzrItemState
            Get
                Return _State
            End Get
        End Property
        ''' <summary>
        ''' Lets the sequencer set Processing or ReadyFailure directly, without going through
        ''' SetResponse.
        ''' </summary>
        Friend Property InternalState() As KsHttpRqstSqnzrItemState
            Get
                Return _State
            End Get
            Set(ByVal value As KsHttpRqstSqnzrItemState)
                _State = value
            End Set
        End Property
#End Region

#Region " Cloning "
        ''' <summary>
        ''' Deep copy made by serializing to memory and reading it back, so the copy shares ItemID,
        ''' state and counters with the original; if any step throws, the result is Nothing.
        ''' </summary>
        Public Function MyClone() As KsHttpRqstSqnzrItem
            Try
                Dim bf As New BinaryFormatter
                Dim ms As New MemoryStream

                bf.Serialize(ms, Me)
                ms.Position = 0

                MyClone = DirectCast(bf.Deserialize(ms), KsHttpRqstSqnzrItem)

                ms.Close()
                ms.Dispose()
            Catch ex As Exception
                MyClone = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Same serialization as MyClone, returned as Base64 text that Deserial(String) can turn
        ''' back into an item.
        ''' </summary>
        Public Function MyCloneB64() As String
            Try
                Dim bf As New BinaryFormatter
                Dim ms As New MemoryStream

                bf.Serialize(ms, Me)
                ms.Position = 0

                MyCloneB64 = Convert.ToBase64String(ms.ToArray)

                ms.Close()
                ms.Dispose()
            Catch ex As Exception
                MyCloneB64 = Nothing
            End Try
        End Function
        Public Shared Function Deserial(ByVal Data As Byte()) As KsHttpRqstSqnzrItem
            Try
                Dim bf As New BinaryFormatter
                Dim ms As New MemoryStream(Data)
                ms.Position = 0

                Deserial = DirectCast(bf.Deserialize(ms), KsHttpRqstSqnzrItem)

                ms.Close()
                ms.Dispose()
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function
        ''' <summary>
        ''' Invalid Base64 text or a failed deserialization both give Nothing instead of an
        ''' exception.
        ''' </summary>
        Public Shared Function Deserial(ByVal Data As String) As KsHttpRqstSqnzrItem
            Try
                Deserial = Deserial(Convert.FromBase64String(Data))
            Catch ex As Exception
                Deserial = Nothing
            End Try
        End Function
#End Region

#Region " Internal setters "
        ''' <summary>
        ''' Records a response and picks the next state. With Retries 3, three 500 responses take
        ''' the counter 3→2 (Retry), 2→1 (Retry) and 1→0 (ReadyFailure), which is three attempts in
        ''' all. A Nothing response changes nothing and returns False.
        ''' </summary>
        Friend Function SetResponse(ByVal Resp As KsHttpResponse) As Boolean
            Try
                If Resp Is Nothing Then Return False

                _CrntRetries -= 1
                _Resp = Resp

                _LastResponse = Now

                ' Any status from 200 to 299 counts as success and clears the remaining retries.
                If Resp.StatusCode > 199 And Resp.StatusCode < 300 Then
                    _State = KsHttpRqstSqnzrItemState.Ready
                    _CrntRetries = 0
                ElseIf _CrntRetries < 1 Then
                    _State = KsHttpRqstSqnzrItemState.ReadyFailure
                Else
                    _State = KsHttpRqstSqnzrItemState.Retry
                End If

                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region
    End Class

    ''' <summary>
    ''' Owns the request queue and the defaults that AddRequest applies to new items.
    ''' </summary>
    Public Class KsHttpRqstSqnzr
        Implements IDisposable

        ''' <summary>
        ''' Shared between the adding methods and HandleData; every Enqueue and Dequeue is wrapped
        ''' in SyncLock on this queue.
        ''' </summary>
        Private _ReqstQueue As New Queue(Of KsHttpRqstSqnzrItem)
        Private _ResultCol As New Collection

        Private _StopWork As Boolean = False
        Private _IsStopped As Boolean = False
        Private _HoldResp As Boolean = False
        Private _Retries As Integer = 3

        Private _disposedValue As Boolean = False        ' To detect redundant calls

#Region " Public Trigger Methods "
        Public Property HoldResponse() As Boolean
            Get
                Return _HoldResp
            End Get
            Set(ByVal value As Boolean)
                _HoldResp = value
            End Set
        End Property

        Public Property Retries() As Integer
            Get
                Return _Retries
            End Get
            Set(ByVal value As Integer)
                Select Case value
                    Case Is < 0
                        _Retries = 0
                    Case Is > 20
                        _Retries = 20
                    Case Else
                        _Retries = value
                End Select
            End Set
        End Property
#End Region

#Region " Request "
        ''' <summary>
        ''' Uses the sequencer's current Retries and HoldResponse. Returns the new item's ID, or an
        ''' empty string for a Nothing request or a failure.
        ''' </summary>
        Public Function AddRequest(ByVal Rqst As KsHttpRequest) As String
            Try
                If Rqst Is Nothing Then Return String.Empty
                Dim NI As New KsHttpRqstSqnzrItem(_Retries, _HoldResp, Rqst)
                SyncLock _ReqstQueue
                    _ReqstQueue.Enqueue(NI)
                End SyncLock
                Return NI.ItemID
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' The given retry count is clamped to 0..20 by the item, while the hold flag comes from
        ''' the sequencer.
        ''' </summary>
        Public Function AddRequest(ByVal xRetries As Integer, ByVal Rqst As KsHttpRequest) As String
            Try
                If Rqst Is Nothing Then Return String.Empty
                Dim NI As New KsHttpRqstSqnzrItem(xRetries, _HoldResp, Rqst)
                SyncLock _ReqstQueue
                    _ReqstQueue.Enqueue(NI)
                End SyncLock
                Return NI.ItemID
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Function AddRequest(ByVal Retries As Integer, ByVal Hold As Boolean, ByVal Rqst As KsHttpRequest) As String
            Try
                If Rqst Is Nothing Then Return String.Empty
                Dim NI As New KsHttpRqstSqnzrItem(Retries, Hold, Rqst)
                SyncLock _ReqstQueue
                    _ReqstQueue.Enqueue(NI)
                End SyncLock
                Return NI.ItemID
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

#End Region

#Region " Item "
        ''' <summary>
        ''' Enqueues the item as it is, keeping its ID, counters and state; HandleData also uses
        ''' this to put Retry items back in the queue.
        ''' </summary>
        Public Function AddItem(ByVal Item As KsHttpRqstSqnzrItem) As Boolean
            Try
                If Item Is Nothing Then Return False
                SyncLock _ReqstQueue
                    _ReqstQueue.Enqueue(Item)
                End SyncLock
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function
#End Region

#Region " Processing Loop "
        ''' <summary>
        ''' Polls the queue until _StopWork is set. Each pass handles at most one item and then
        ''' sleeps 20 ms.
        ''' </summary>
        Private Sub HandleData()

            Dim RC As KsHttpTcpClient = Nothing

            Try
                Do While Not _StopWork
                    If _ReqstQueue.Count > 0 Then
                        If RC Is Nothing Then
                            ' The client is created on the first pass that finds work and is
                            ' reused for every later request on this loop.
                            RC = New KsHttpTcpClient(5, 5)
                        End If

                        Dim NI As KsHttpRqstSqnzrItem = Nothing

                        SyncLock _ReqstQueue
                            NI = _ReqstQueue.Dequeue
                        End SyncLock

                        If Not NI Is Nothing Then
                            ' Locking the item keeps its state changes in one block while the
                            ' request is in flight.
                            SyncLock NI
                                NI.InternalState = KsHttpRqstSqnzrItemState.Processing
                                Dim Resp As KsHttpResponse = Nothing
                                If RC.SendRequest(NI.Request, Resp) Then
                                    NI.SetResponse(Resp)
                                    ' A Retry item goes to the back of the queue, so items that
                                    ' are still pending get their turn before it is sent again.
                                    If NI.ItemState = KsHttpRqstSqnzrItemState.Retry Then
                                        AddItem(NI)
                                    End If
                                Else
                                    ' A failed send marks the item failed at once, without using
                                    ' up its remaining retries.
                                    NI.InternalState = KsHttpRqstSqnzrItemState.ReadyFailure
                                End If
                            End SyncLock
                        End If
                    End If

                    Thread.Sleep(20)
                Loop
            Catch ex As ThreadAbortException
                _IsStopped = True
            Catch ex As ThreadInterruptedException
                _IsStopped = True
            Catch ex As Exception
                ' Any exception ends the loop, and _IsStopped records that it ended.
                _IsStopped = True
            Finally
                ' The nested Try/Finally blocks make sure TcpDisConn and Dispose still run when an
                ' earlier shutdown step throws.
                If Not RC Is Nothing Then
                    Try
                        RC.StopWork = True
                    Finally
                        Try
                            RC.TcpDisConn(False)
                        Finally
                            RC.Dispose()
                        End Try
                    End Try
                    RC = Nothing
                End If
            End Try

        End Sub
#End Region

        Public ReadOnly Property IsDisposed() As Boolean
            Get
                Return _disposedValue
            End Get
        End Property

#Region " IDisposable "
        ''' <summary>
        ''' Marks the instance as disposed; IsDisposed reports this flag.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            Me._disposedValue = True
        End Sub

#Region " IDisposable Support "
        Public Sub Dispose() Implements IDisposable.Dispose
            ' Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region
#End Region
    End Class

#End Region

#Region " Enums "
    ''' <summary>
    ''' Items start as Initialized and are Processing while being sent. They become Ready after a
    ''' 2xx, Retry while they are queued again, and ReadyFailure once retries run out or the send
    ''' fails.
    ''' </summary>
    Public Enum KsHttpRqstSqnzrItemState
        Initialized

        Processing

        Ready
        ReadyFailure

        Retry
    End Enum
#End Region
End Namespace
