' Tracks two-way HTTP requests per connection and queues the messages to be sent back for each
' one. KsHttp2wRequestItem holds one request, keyed as "ConnID@RequestID", plus a locked
' first-in-first-out queue of responses or requests wrapped in AnswerHndlr; an add with IsReady
' set closes the queue to further adds. KsHttp2wRequestControl keeps these items in a locked
' dictionary. AddNextItem routes incoming requests and responses to new or existing items,
' GetNextUnhandledKey picks the oldest item not yet marked handled, and
' GetOldestResponseOfConnection dequeues the oldest pending answer of one connection. Each
' successful Add counts down ReorgAfter and then removes items that are fully transmitted or
' marked with SendError.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices
Imports ObleZa.Common.Server.Http

Namespace Http2w


    ''' <summary>
    ''' One received request together with the answers still waiting to be sent for it; the queue
    ''' and the ready flag are guarded by locking _RespData.
    ''' </summary>
    Public Class KsHttp2wRequestItem
        Private _ConnID As String = String.Empty
        Private _RequestID As String = String.Empty
        Private _Request As KsHttpRequest
        Private _RecDate As Date
        Private _ReqHandle As Boolean = False
        ''' <summary>
        ''' Besides holding the pending answers, this queue is the lock object for _RespIsReady and
        ''' _LastSendDate updates.
        ''' </summary>
        Private _RespData As New Queue(Of AnswerHndlr)
        ''' <summary>
        ''' Once true, every AddNextAnswer overload returns False; together with an empty queue it
        ''' makes AllDataTransmitted true.
        ''' </summary>
        Private _RespIsReady As Boolean = False
        ''' <summary>
        ''' Set only from outside; a true value makes the item count as finished in CountActive and
        ''' ReorgData even with answers still queued.
        ''' </summary>
        Private _SendError As Boolean = False
        Private _LastSendDate As Date

        Public Sub New(ByVal ConnID As String, ByVal Reqst As KsHttpRequest)
            ' Concatenating with String.Empty turns a Nothing ConnID into an empty string, so Trim
            ' does not throw.
            _ConnID = String.Concat(String.Empty, ConnID).Trim
            _Request = Reqst
            If Not _Request Is Nothing Then
                ' The request ID comes from the ReqTE header; with a Nothing request it stays
                ' empty and the key becomes "ConnID@".
                _RequestID = _Request(KsHttpHeaderFields.ReqTE)
            End If
            _RecDate = Now
            _LastSendDate = Now
        End Sub

        Public Sub New(ByVal ConnID As String, ByVal Reqst As KsHttpRequest, ByVal ReqstID As String)
            _ConnID = String.Concat(String.Empty, ConnID).Trim
            _Request = Reqst
            _RequestID = ReqstID
            ' An explicit ReqstID takes precedence; the ReqTE header is used only when it is
            ' Nothing or empty.
            If String.IsNullOrEmpty(_RequestID) And Not _Request Is Nothing Then
                _RequestID = _Request(KsHttpHeaderFields.ReqTE)
            End If
            _RecDate = Now
            _LastSendDate = Now
        End Sub

        Public ReadOnly Property ConnID() As String
            Get
                Return _ConnID
            End Get
        End Property

        Public ReadOnly Property RequestID() As String
            Get
                Return _RequestID
            End Get
        End Property

        ''' <summary>
        ''' Dictionary key of the item, e.g. ConnID "c1" and RequestID "42" give "c1@42";
        ''' Item(ConnID, RequestID) and the response branch of AddNextItem build the same format, so
        ''' they must match.
        ''' </summary>
        Public Function GetKey() As String
            Return _ConnID & "@" & _RequestID
        End Function

        Public ReadOnly Property Request() As KsHttpRequest
            Get
                Return _Request
            End Get
        End Property

        Public ReadOnly Property RequestDate() As Date
            Get
                Return _RecDate
            End Get
        End Property

        ''' <summary>
        ''' True only after an add with IsReady set and all queued answers dequeued; an empty queue
        ''' that was never marked ready still returns False.
        ''' </summary>
        Public Function AllDataTransmitted() As Boolean
            Try
                SyncLock _RespData
                    Return _RespIsReady And _RespData.Count = 0
                End SyncLock

            Catch ex As Exception
                Return False

            End Try
        End Function

        Public Function GetRespCount() As Integer
            Try
                SyncLock _RespData
                    Return _RespData.Count
                End SyncLock

            Catch ex As Exception
                Return -1

            End Try
        End Function

        ''' <summary>
        ''' Queues a response without changing the ready flag; refused once the item is ready.
        ''' </summary>
        Public Function AddNextAnswer(ByVal Resp As KsHttpResponse) As Boolean
            Try
                SyncLock _RespData
                    If _RespIsReady Then Return False
                    _RespData.Enqueue(New AnswerHndlr(Resp))
                End SyncLock

                Return True
            Catch ex As Exception
                Return False

            End Try
        End Function

        ''' <summary>
        ''' With IsReady True this answer is still queued, but it is the last one the item accepts.
        ''' </summary>
        Public Function AddNextAnswer(ByVal Resp As KsHttpResponse, ByVal IsReady As Boolean) As Boolean
            Try
                SyncLock _RespData
                    If _RespIsReady Then Return False
                    _RespData.Enqueue(New AnswerHndlr(Resp))
                    _RespIsReady = IsReady
                End SyncLock

                Return True
            Catch ex As Exception
                Return False

            End Try
        End Function

        ''' <summary>
        ''' Same as the response overload, but queues a request to be sent back over the connection.
        ''' </summary>
        Public Function AddNextAnswer(ByVal Reqst As KsHttpRequest) As Boolean
            Try
                SyncLock _RespData
                    If _RespIsReady Then Return False
                    _RespData.Enqueue(New AnswerHndlr(Reqst))
                End SyncLock

                Return True
            Catch ex As Exception
                Return False

            End Try
        End Function

        Public Function AddNextAnswer(ByVal Reqst As KsHttpRequest, ByVal IsReady As Boolean) As Boolean
            Try
                SyncLock _RespData
                    If _RespIsReady Then Return False
                    _RespData.Enqueue(New AnswerHndlr(Reqst))
                    _RespIsReady = IsReady
                End SyncLock

                Return True
            Catch ex As Exception
                Return False

            End Try
        End Function

        ''' <summary>
        ''' Dequeues the oldest answer and returns its request or response; with an empty queue
        ''' Dequeue throws, so Nothing is returned and _LastSendDate is left unchanged.
        ''' </summary>
        Public Function GetAnswerRespToSend() As KsHttpMessageBase
            Try
                GetAnswerRespToSend = Nothing

                SyncLock _RespData
                    ' An AnswerHndlr built from Nothing keeps state NoItems; it is still consumed
                    ' here, returns Nothing and still updates _LastSendDate.
                    With _RespData.Dequeue
                        Select Case .State
                            Case AnswerHndlrState.HasRequest
                                GetAnswerRespToSend = .Request

                            Case AnswerHndlrState.HasResponse
                                GetAnswerRespToSend = .Response

                            Case Else
                                GetAnswerRespToSend = Nothing

                        End Select
                    End With

                    _LastSendDate = Now
                End SyncLock

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' With an empty queue Peek throws and 1/1/2100 is returned, the same start value
        ''' GetOldestResponseOfConnection uses, so an item with nothing pending is never chosen
        ''' there.
        ''' </summary>
        Public Function GetDateOfNextAnswer() As Date
            Try
                SyncLock _RespData
                    Return _RespData.Peek.SetDate
                End SyncLock

            Catch ex As Exception
                Return #1/1/2100#

            End Try
        End Function

        Public Property SendError() As Boolean
            Get
                Return _SendError
            End Get

            Set(ByVal value As Boolean)
                _SendError = value
            End Set
        End Property

        Public Property LastSendDate() As Date
            Get
                Return _LastSendDate
            End Get

            Set(ByVal value As Date)
                ' The date only moves forward, and only when the receive date is after 2010.
                ' Example: received 10:00, last send 10:05, a value of 10:03 is ignored while
                ' 10:07 is stored.
                If _RecDate.Year > 2010 Then
                    If value > _RecDate And value > _LastSendDate Then
                        _LastSendDate = value
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Request is handled.
        ''' </summary>
        ''' <value>Flag</value>
        ''' <returns>[True] if the request is handled, [False] if a new answer or request is possible.
        ''' </returns>
        ''' <remarks>Used in classes or functions which are reading and conducting the answers or requests.
        ''' </remarks>
        Public Property ReqHandle() As Boolean
            Get
                ' KsHttp2wRequestControl.GetNextUnhandledKey skips every item where this flag is
                ' true.
                Return _ReqHandle
            End Get

            Set(ByVal value As Boolean)
                _ReqHandle = value
            End Set
        End Property

        ''' <summary>
        ''' Records which of the two message kinds an AnswerHndlr holds; NoItems means neither
        ''' setter accepted a value.
        ''' </summary>
        Private Enum AnswerHndlrState
            NoItems
            HasResponse
            HasRequest
        End Enum

        ''' <summary>
        ''' Wraps one queued answer; it holds either a response or a request, never both, because
        ''' each setter refuses a value once the other kind is set.
        ''' </summary>
        Private Class AnswerHndlr
            Private _Resp As KsHttpResponse
            Private _Reqst As KsHttpRequest
            Private _Date As Date = Now
            Private _State As AnswerHndlrState = AnswerHndlrState.NoItems

            Friend Sub New()
            End Sub

            Friend Sub New(ByVal Resp As KsHttpResponse)
                Me.Response = Resp
                _Date = Now
            End Sub

            ''' <summary>
            ''' The Response setter first sets _Date to Now, so the given date must be assigned
            ''' afterwards to take effect; the same order holds in the request constructor below.
            ''' </summary>
            Friend Sub New(ByVal Resp As KsHttpResponse, ByVal [Date] As Date)
                Me.Response = Resp
                _Date = [Date]
            End Sub

            Friend Sub New(ByVal Reqst As KsHttpRequest)
                Me.Request = Reqst
                _Date = Now
            End Sub

            Friend Sub New(ByVal Reqst As KsHttpRequest, ByVal [Date] As Date)
                Me.Request = Reqst
                _Date = [Date]
            End Sub

            Friend ReadOnly Property State() As AnswerHndlrState
                Get
                    Return _State
                End Get
            End Property

            Friend Property Response() As KsHttpResponse
                Get
                    Return _Resp
                End Get

                Set(ByVal value As KsHttpResponse)
                    ' Nothing is ignored silently and the state stays unchanged; a second response
                    ' on the same handler replaces the first and resets the date.
                    If Not value Is Nothing And _Reqst Is Nothing Then
                        _Resp = value
                        _State = AnswerHndlrState.HasResponse
                        _Date = Now
                    End If
                End Set
            End Property

            Friend Property Request() As KsHttpRequest
                Get
                    Return _Reqst
                End Get

                Set(ByVal value As KsHttpRequest)
                    If Not value Is Nothing And _Resp Is Nothing Then
                        _Reqst = value
                        _State = AnswerHndlrState.HasRequest
                        _Date = Now
                    End If
                End Set
            End Property

            ''' <summary>
            ''' Timestamp of the answer, read through GetDateOfNextAnswer to find the oldest pending
            ''' answer of a connection.
            ''' </summary>
            Friend Property SetDate() As Date
                Get
                    Return _Date
                End Get

                Set(ByVal value As Date)
                    _Date = value
                End Set
            End Property

        End Class

    End Class

    ''' <summary>Class for handling request and its nows <see cref="KsHttpRequest">KsHttpRequest</see> or answers <see cref="KsHttpResponse">KsHttpResponse</see>.
    ''' </summary>
    Public Class KsHttp2wRequestControl
        ''' <summary>
        ''' All items keyed by KsHttp2wRequestItem.GetKey; every member locks on this dictionary
        ''' before reading or changing it.
        ''' </summary>
        Private _Data As New Dictionary(Of String, KsHttp2wRequestItem)
        Private _ReorgAfter As Integer = 10
        ''' <summary>
        ''' The field initializer runs before the constructor body, so the first reorganization
        ''' happens after ten adds even when another ReorgAfter is passed in; later rounds reload
        ''' the counter from the current ReorgAfter.
        ''' </summary>
        Private _ReorgCounter As Integer = _ReorgAfter

        ''' <summary>Creates a new <see cref="KsHttp2wRequestControl">KsHttp2wRequestControl</see> instance.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>Creates a new <see cref="KsHttp2wRequestControl">KsHttp2wRequestControl</see> instance.
        ''' </summary>
        ''' <param name="xReorgAfter"><see cref="KsHttp2wRequestControl.ReorgAfter">ReorgAfter</see> value at the start.</param>
        Public Sub New(ByVal xReorgAfter As Integer)
            ' Set through the property so the value is clamped to 1..999.
            Me.ReorgAfter = xReorgAfter
        End Sub

        ''' <summary>A given number to reorganize the handler dictionary.
        ''' </summary>
        ''' <value>A number from 1 to 999.</value>
        ''' <returns>The current value.</returns>
        ''' <remarks>Because removing elements from dictionaries is slower than ading them, a reorganization should be done after a given 
        ''' number of adding new items.</remarks>
        Public Property ReorgAfter() As Integer
            Get
                Return _ReorgAfter
            End Get

            Set(ByVal value As Integer)
                ' Clamps the value, e.g. 0 becomes 1 and 5000 becomes 999.
                Select Case value
                    Case Is < 1
                        _ReorgAfter = 1

                    Case Is > 999
                        _ReorgAfter = 999

                    Case Else
                        _ReorgAfter = value

                End Select
            End Set
        End Property

        Public Function Count() As Integer
            Try
                SyncLock _Data
                    Return _Data.Count
                End SyncLock

            Catch ex As Exception
                Return -1

            End Try
        End Function

        ''' <summary>
        ''' Counts items that still have answers pending or are not yet marked ready, excluding
        ''' those with SendError set; returns -1 on failure.
        ''' </summary>
        Public Function CountActive() As Integer
            Try
                SyncLock _Data
                    CountActive = 0

                    For Each Req As KsHttp2wRequestItem In _Data.Values
                        If Not Req.AllDataTransmitted And Not Req.SendError Then
                            CountActive = CountActive + 1
                        End If
                    Next

                    Return CountActive

                End SyncLock

            Catch ex As Exception
                Return -1

            End Try
        End Function

        ''' <summary>
        ''' A duplicate key or a Nothing item makes the dictionary add throw, so False is returned
        ''' and the counter is not decremented. Example with ReorgAfter 3: the third successful add
        ''' runs ReorgData and resets the counter to 3.
        ''' </summary>
        Public Function Add(ByVal Req As KsHttp2wRequestItem) As Boolean
            Try
                Add = True
                SyncLock _Data
                    _Data.Add(Req.GetKey, Req)

                    _ReorgCounter = _ReorgCounter - 1
                    If _ReorgCounter < 1 Then
                        ' ReorgData locks _Data again; the same thread already holds this lock and
                        ' Monitor locks are reentrant, so this does not block.
                        ReorgData()
                        _ReorgCounter = _ReorgAfter
                    End If

                End SyncLock

            Catch ex As Exception
                Return False

            End Try
        End Function

        Public Function ReorgData() As Boolean
            Try
                ' Keys are collected first because removing from the dictionary while enumerating
                ' its Values would throw.
                Dim RDel As New Collection

                ReorgData = True
                SyncLock _Data
                    For Each Req As KsHttp2wRequestItem In _Data.Values
                        ' Finished items and items whose sending failed are dropped, even if
                        ' answers remain queued in a failed one.
                        If Req.AllDataTransmitted Or Req.SendError Then
                            RDel.Add(Req.GetKey)
                        End If
                    Next

                    For Each Key As String In RDel
                        _Data.Remove(Key)
                    Next

                End SyncLock

            Catch ex As Exception
                Return False

            End Try
        End Function

        ''' <summary>
        ''' The method takes a lock on the instance in addition to the lock on _Data.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function GetNextUnhandledKey() As String
            Try

                SyncLock _Data
                    Dim Res As String = String.Empty
                    Dim IDt As Date = #1/1/2100#

                    ' Picks the unhandled item with the earliest RequestDate; on equal dates the
                    ' first one enumerated wins. Returns an empty string when every item is
                    ' handled or the dictionary is empty.
                    For Each Req As KsHttp2wRequestItem In _Data.Values
                        If Not Req.ReqHandle Then
                            If Req.RequestDate < IDt Then
                                IDt = Req.RequestDate
                                Res = Req.GetKey
                            End If
                        End If
                    Next

                    Return Res

                End SyncLock

            Catch ex As Exception
                Return String.Empty

            End Try
        End Function

        Public Function GetOldestResponseOfConnection(ByVal ConnectionID As String,
                                                      ByRef SendKey As String) As KsHttpMessageBase
            Try
                Dim Res As KsHttpMessageBase = Nothing

                SyncLock _Data
                    Dim Key As String = String.Empty
                    Dim IDt As Date = #1/1/2100#
                    ' SendKey is reset first, so on exit it is empty whenever no answer was found
                    ' for the connection.
                    SendKey = String.Empty

                    For Each Req As KsHttp2wRequestItem In _Data.Values
                        ' String.Equals compares ordinally and case-sensitively, so the connection
                        ' ID must match exactly.
                        If Req.ConnID.Equals(ConnectionID) Then
                            ' Because the comparison is strict, items with an empty queue
                            ' (reported as 1/1/2100) are never chosen.
                            If Req.GetDateOfNextAnswer < IDt Then
                                Key = Req.GetKey
                                IDt = Req.GetDateOfNextAnswer
                            End If
                        End If
                    Next

                    If Not String.IsNullOrEmpty(Key) Then
                        SendKey = Key
                        ' The answer is dequeued and so removed from the item; the item itself
                        ' stays in the dictionary until ReorgData drops it.
                        Res = _Data(Key).GetAnswerRespToSend
                    End If
                End SyncLock

                Return Res

            Catch ex As Exception
                Return Nothing

            End Try
        End Function

        Public Function AddNextItem(ByVal ConnID As String,
                                    ByVal Item As KsHttpMessageBase) As AddItemStates
            Dim Req As KsHttp2wRequestItem
            Dim Reqst As KsHttpRequest
            Dim xKey As String
            Dim Resp As KsHttpResponse

            Try
                AddNextItem = AddItemStates.NoResult

                SyncLock _Data
                    ' For requests the item key is built from ConnID and the ReqTE header, as in
                    ' the KsHttp2wRequestItem constructor.
                    If TypeOf Item Is KsHttpRequest Then
                        Reqst = DirectCast(Item, KsHttpRequest)
                        Req = New KsHttp2wRequestItem(ConnID, Reqst)

                        Select Case Reqst.Method
                            ' These methods open a new item; a key that already exists is reported
                            ' and nothing is added.
                            Case KsHttpMethods.Connect, KsHttpMethods.DisconnW8,
                                KsHttpMethods.ReconnW8, KsHttpMethods.Request
                                If _Data.ContainsKey(Req.GetKey) Then
                                    AddNextItem = AddItemStates.ReqstAllreadyExists

                                Else
                                    ' Add may also run ReorgData, which can remove other finished
                                    ' items during this call.
                                    If Not Add(Req) Then
                                        AddNextItem = AddItemStates.ProcessError
                                    Else
                                        AddNextItem = AddItemStates.AddOK

                                    End If
                                End If

                            ' Disconnect and ping requests are queued as answers on the existing
                            ' item with the same key, i.e. the same ReqTE value; the temporary
                            ' item Req only supplies the key.
                            Case KsHttpMethods.Disconnect, KsHttpMethods.PingMeth
                                If Not _Data.ContainsKey(Req.GetKey) Then
                                    AddNextItem = AddItemStates.NotFoundReqst4Answer

                                Else
                                    ' AddNextAnswer refuses when the target item is already marked
                                    ' ready, which is reported as ProcessError.
                                    If Not _Data(Req.GetKey).AddNextAnswer(Reqst) Then
                                        AddNextItem = AddItemStates.ProcessError
                                    Else
                                        AddNextItem = AddItemStates.AddOK

                                    End If
                                End If

                            Case Else
                                AddNextItem = AddItemStates.MethodNotAllowed

                        End Select


                    ElseIf TypeOf Item Is KsHttpResponse Then
                        Resp = DirectCast(Item, KsHttpResponse)
                        ' A response is matched by its RspETag header, which must carry the ReqTE
                        ' value of the request it answers, e.g. ETag "42" on connection "c1" finds
                        ' key "c1@42".
                        xKey = ConnID & "@" & Resp(KsHttpHeaderFields.RspETag)

                        If Not _Data.ContainsKey(xKey) Then
                            AddNextItem = AddItemStates.NotFoundReqst4Answer

                        Else
                            If Not _Data(xKey).AddNextAnswer(Resp) Then
                                AddNextItem = AddItemStates.ProcessError
                            Else
                                AddNextItem = AddItemStates.AddOK

                            End If
                        End If

                    Else
                        ' Any other message type, and a Nothing item, fall through both type
                        ' checks to UnknownObject.
                        AddNextItem = AddItemStates.UnknownObject

                    End If
                End SyncLock

            Catch ex As Exception
                Return AddItemStates.ProcessError

            End Try
        End Function

        ''' <summary>
        ''' An unknown key makes the dictionary throw KeyNotFoundException, which is caught, so
        ''' Nothing is returned.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Key As String) As KsHttp2wRequestItem
            Get
                Try
                    SyncLock _Data
                        Return _Data(Key)
                    End SyncLock

                Catch ex As Exception
                    Return Nothing

                End Try
            End Get
        End Property

        ''' <summary>
        ''' Joins the two parts with "@" exactly as KsHttp2wRequestItem.GetKey does; an unknown pair
        ''' returns Nothing.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal ConnID As String,
                                              ByVal RequestID As String) As KsHttp2wRequestItem
            Get
                Try
                    SyncLock _Data
                        Return _Data(ConnID & "@" & RequestID)
                    End SyncLock

                Catch ex As Exception
                    Return Nothing

                End Try
            End Get
        End Property


        Public Enum AddItemStates
            ''' <summary>After initializing the value in <see cref="KsHttp2wRequestControl.AddNextItem">AddNextItem</see> method. 
            ''' </summary>
            NoResult = 0
            ''' <summary>Item is successfully added.
            ''' </summary>
            AddOK = 1
            ''' <summary>The <see cref="KsHttpResponse">KsHttpResponse</see> has no <see cref="KsHttpRequest">KsHttpRequest</see>. 
            ''' </summary>
            NotFoundReqst4Answer = 2
            ''' <summary>You can use [Method] [Request time-entry] for a <see cref="KsHttpRequest">KsHttpRequest</see> time stamp. 
            ''' </summary>
            ReqstAllreadyExists = 3
            ''' <summary>A method which is not allowed was received. 
            ''' </summary>
            MethodNotAllowed = 97
            ''' <summary>Item is neither <see cref="KsHttpRequest">KsHttpRequest</see> nor <see cref="KsHttpResponse">KsHttpResponse</see>. 
            ''' </summary>
            UnknownObject = 98
            ''' <summary>General error in the processing. 
            ''' </summary>
            ProcessError = 99
        End Enum

    End Class

End Namespace
