' KsDx2TaskObj holds the state of one task: request chunks sent in by a caller and response chunks
' produced for it, each in its own queue of KsDx2DataPart with its own completion flag, plus
' progress and error status kept in a KsDx2TaskInfo. Producers append chunks with Add or
' AddRspData, and consumers poll HasRequestData/NextRequstData or HasResponseData/NextResponseData
' until the matching completion flag is set. TaskClose marks the task finished, with or without an
' error, and after that TaskSetProgress refuses updates. Most accessors refresh a last-activity
' time, and RemainValidSeconds counts down from it so that an idle task can be expired. Each queue
' is locked on itself, the two completion flags on a shared lock object, and the task info on
' itself; most methods catch exceptions and return False, Nothing or -1 instead of throwing.
' KsDx2TaskObjProxy adds flags for forwarding the task to a server, and it drains the request
' queue into a KsDx2DataPartDict to get the combined request.
Namespace DEX2

    Public Class KsDx2TaskObj
        ''' <summary>
        ''' Lock object that guards only the two completion flags; the queues and the task info are
        ''' locked on themselves.
        ''' </summary>
        Private _thrdObj As Object = New Object()
        Private _taskInf As KsDx2TaskInfo

        ''' <summary>
        ''' Set only by the request constructors. Once it is non-empty, Add rejects requests with
        ''' any other content type.
        ''' </summary>
        Private _RqstDataType As String = String.Empty
        Private _RqstDataComplete As Boolean
        Private _RqstData As New Queue(Of KsDx2DataPart)

        Private _RespDataType As String = String.Empty
        Private _RespDataComplete As Boolean
        Private _RespData As New Queue(Of KsDx2DataPart)

        Private _IsInProgress As Boolean = False

        ''' <summary>
        ''' Refreshed by most calls; RemainValidSeconds measures idle time from here.
        ''' </summary>
        Private _TaskLastActivity As Date = Now
        ''' <summary>
        ''' Lifetime in seconds, 300 unless a constructor passes a value; 0 means the task never
        ''' expires.
        ''' </summary>
        Private _TaskValidSec As Integer = 300

        Private _TaskIsLocal As Boolean = True
        Private _ProcessNameForTask As String = String.Empty

        ''' <summary>
        ''' An empty or Nothing TaskID gets a fresh GUID string, so a caller can let the task name
        ''' itself.
        ''' </summary>
        Public Sub New(ByVal ValidSec As Integer,
                       ByVal TaskID As String)

            ValidSecs = ValidSec
            If (String.IsNullOrEmpty(TaskID)) Then
                ' Both progress values start at 0.
                _taskInf = New KsDx2TaskInfo(Guid.NewGuid.ToString, 0, 0)
            Else
                _taskInf = New KsDx2TaskInfo(TaskID, 0, 0)
            End If

        End Sub

        ''' <summary>
        ''' This overload does not call ValidSecs, so the lifetime stays at the 300-second default.
        ''' </summary>
        Public Sub New(ByVal Rqst As KsDx2Request)
            With Rqst
                'Validierung
                If (String.IsNullOrEmpty(.UserId)) Then
                    ' Without a user id, the TaskInfo overload that takes no user is used.
                    _taskInf = New KsDx2TaskInfo(.TaskID, 0, 0)
                Else
                    _taskInf = New KsDx2TaskInfo(.TaskID, Rqst.UserId, 0, 0)
                End If
                _RqstDataComplete = .DataComplete
                _RqstDataType = .ContentDataType
                ' An empty first chunk is not queued, but its completion flag and content type are
                ' still taken over.
                If (Not String.IsNullOrEmpty(.ContentData)) Then
                    _RqstData.Enqueue(New KsDx2DataPart(.ContentData, .DataPosStart, .DataPosEnd))
                End If
            End With
        End Sub

        ''' <summary>
        ''' Same as the request-only constructor, but it sets the lifetime first; a negative
        ''' ValidSec is clamped to 0, which means unlimited.
        ''' </summary>
        Public Sub New(ByVal Rqst As KsDx2Request,
                       ByVal ValidSec As Integer)

            ValidSecs = ValidSec
            With Rqst
                'Validierung
                If (String.IsNullOrEmpty(.UserId)) Then
                    _taskInf = New KsDx2TaskInfo(.TaskID, 0, 0)
                Else
                    _taskInf = New KsDx2TaskInfo(.TaskID, Rqst.UserId, 0, 0)
                End If
                _RqstDataComplete = .DataComplete
                _RqstDataType = .ContentDataType
                If (Not String.IsNullOrEmpty(.ContentData)) Then
                    _RqstData.Enqueue(New KsDx2DataPart(.ContentData, .DataPosStart, .DataPosEnd))
                End If
            End With
        End Sub

        ''' <summary>
        ''' Appends one more request chunk to this task. It returns False on a type mismatch or on
        ''' any exception, for example when Rqst is Nothing.
        ''' </summary>
        Public Function Add(ByVal Rqst As KsDx2Request) As Boolean
            Try
                _TaskLastActivity = Now
                ' An empty stored type accepts any incoming type. String.Equals is an ordinal,
                ' case-sensitive comparison, so "XML" and "xml" do not match.
                If (Not String.IsNullOrEmpty(_RqstDataType)) Then
                    If (Not _RqstDataType.Equals(Rqst.ContentDataType)) Then
                        Return False
                    End If
                End If
                SyncLock _RqstData
                    If (Not String.IsNullOrEmpty(Rqst.ContentData)) Then
                        _RqstData.Enqueue(New KsDx2DataPart(Rqst.ContentData, _
                                                            Rqst.DataPosStart, Rqst.DataPosEnd))
                    End If
                End SyncLock
                ' The flag always takes the latest request's value, even when that request carried
                ' no content, so the last chunk sent decides completeness.
                SyncLock _thrdObj
                    _RqstDataComplete = Rqst.DataComplete
                End SyncLock

            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public Property ProcessName() As String
            Get
                Return _ProcessNameForTask
            End Get
            Set(ByVal value As String)
                ' Prefixing String.Empty turns Nothing into "" before Trim, so the property never
                ' holds Nothing.
                _ProcessNameForTask = (String.Empty + value).Trim()
            End Set
        End Property

        Public ReadOnly Property RequestDataType() As String
            Get
                Return _RqstDataType
            End Get
        End Property

        Public ReadOnly Property RequestDataComplete() As Boolean
            Get
                ' Even polling this flag counts as activity and keeps the task from expiring.
                _TaskLastActivity = Now
                Return _RqstDataComplete
            End Get
        End Property

        Public Property IsInProgress() As Boolean
            Get
                Return _IsInProgress
            End Get
            Set(ByVal value As Boolean)
                _IsInProgress = value
            End Set
        End Property

        ''' <summary>
        ''' The answer can be stale at once if another thread dequeues between this call and
        ''' NextRequstData.
        ''' </summary>
        Public Function HasRequestData() As Boolean
            Try
                _TaskLastActivity = Now
                SyncLock _RqstData
                    Return (_RqstData.Count > 0)
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Dequeue throws on an empty queue; the exception is caught, so the caller gets Nothing
        ''' instead of an error.
        ''' </summary>
        Public Function NextRequstData() As KsDx2DataPart
            Try
                _TaskLastActivity = Now
                SyncLock _RqstData
                    Return _RqstData.Dequeue()
                End SyncLock
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Appends one response chunk with its start and end positions and sets the response
        ''' completion flag to IsDataComplete.
        ''' </summary>
        Public Function AddRspData(ByVal RspData As String,
                                   ByVal Start As UInt64,
                                   ByVal Ende As UInt64,
                                   ByVal IsDataComplete As Boolean) As Boolean
            Try
                _TaskLastActivity = Now
                ' An empty chunk is not queued. An empty final chunk still marks the response
                ' complete; any other empty chunk returns True and changes nothing.
                If (String.IsNullOrEmpty(RspData) AndAlso Not IsDataComplete) Then
                    Return True
                End If
                SyncLock _RespData
                    If (Not String.IsNullOrEmpty(RspData)) Then
                        _RespData.Enqueue(New KsDx2DataPart(RspData, Start, Ende))
                    End If
                End SyncLock
                SyncLock _thrdObj
                    _RespDataComplete = IsDataComplete
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Like the four-argument overload, but it also records progress. An empty non-final chunk
        ''' returns before the progress update, so that progress is dropped.
        ''' </summary>
        Public Function AddRspData(ByVal RspData As String,
                                   ByVal Start As UInt64,
                                   ByVal Ende As UInt64,
                                   ByVal IsDataComplete As Boolean,
                                   ByVal TskCrnt As Integer,
                                   ByVal TskMax As Integer) As Boolean
            Try
                _TaskLastActivity = Now
                If (String.IsNullOrEmpty(RspData) AndAlso Not IsDataComplete) Then
                    Return True
                End If
                SyncLock _RespData
                    If (Not String.IsNullOrEmpty(RspData)) Then
                        _RespData.Enqueue(New KsDx2DataPart(RspData, Start, Ende))
                    End If
                End SyncLock
                ' Unlike TaskSetProgress, this writes progress even after the task has been
                ' closed.
                SyncLock _taskInf
                    _taskInf.TaskCurrent = TskCrnt
                    _taskInf.TaskMax = TskMax
                End SyncLock
                SyncLock _thrdObj
                    _RespDataComplete = IsDataComplete
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Queues the given part object itself, so the caller's start and end values are kept as
        ''' they are.
        ''' </summary>
        Public Function AddRspData(ByVal DataPart As KsDx2DataPart) As Boolean
            Try
                _TaskLastActivity = Now
                ' A missing part, or an empty one that is not the last, counts as success and
                ' leaves the completion flag unchanged. An empty part is not queued.
                If (DataPart Is Nothing) Then
                    Return True
                End If
                If (String.IsNullOrEmpty(DataPart.Data) AndAlso Not DataPart.IsDataComplete) Then
                    Return True
                End If
                SyncLock _RespData
                    If (Not String.IsNullOrEmpty(DataPart.Data)) Then _RespData.Enqueue(DataPart)
                End SyncLock
                SyncLock _thrdObj
                    _RespDataComplete = DataPart.IsDataComplete
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Combines the part-object overload with a progress update; Nothing or an empty non-final
        ''' part returns True before the progress is written.
        ''' </summary>
        Public Function AddRspData(ByVal DataPart As KsDx2DataPart,
                                   ByVal TskCrnt As Integer,
                                   ByVal TskMax As Integer) As Boolean
            Try
                _TaskLastActivity = Now
                If (DataPart Is Nothing) Then
                    Return True
                End If
                If (String.IsNullOrEmpty(DataPart.Data) AndAlso Not DataPart.IsDataComplete) Then
                    Return True
                End If
                SyncLock _RespData
                    If (Not String.IsNullOrEmpty(DataPart.Data)) Then _RespData.Enqueue(DataPart)
                End SyncLock
                SyncLock _taskInf
                    _taskInf.TaskCurrent = TskCrnt
                    _taskInf.TaskMax = TskMax
                End SyncLock
                SyncLock _thrdObj
                    _RespDataComplete = DataPart.IsDataComplete
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public Property ResponseDataType() As String
            Get
                Return _RespDataType
            End Get
            Set(ByVal value As String)
                ' As with ProcessName, Nothing becomes "" and surrounding whitespace is removed.
                _RespDataType = (String.Empty + value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Consumers read this after draining the response queue to tell "no more data yet" from
        ''' "no more data at all".
        ''' </summary>
        Public ReadOnly Property RespondeDataComplete() As Boolean
            Get
                _TaskLastActivity = Now
                Return _RespDataComplete
            End Get
        End Property

        Public Function HasResponseData() As Boolean
            Try
                _TaskLastActivity = Now
                SyncLock _RespData
                    Return (_RespData.Count > 0)
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing when the queue is empty, because Dequeue's exception is caught.
        ''' </summary>
        Public Function NextResponseData() As KsDx2DataPart
            Try
                _TaskLastActivity = Now
                SyncLock _RespData
                    Return _RespData.Dequeue()
                End SyncLock
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' -1 signals that the count could not be read; 0 means the queue is empty.
        ''' </summary>
        Public ReadOnly Property CountRespData() As Integer
            Get
                Try
                    Return _RespData.Count
                Catch ex As Exception
                    Return -1
                End Try
            End Get
        End Property

        Public ReadOnly Property CountReqstData() As Integer
            Get
                Try
                    Return _RqstData.Count
                Catch ex As Exception
                    Return -1
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns False once TaskClose has set TaskIsReady, so progress is frozen for a closed
        ''' task, for example after TaskClose(10, 10) a later TaskSetProgress(5, 10) is refused.
        ''' </summary>
        Public Function TaskSetProgress(ByVal Crnt As Integer,
                                        ByVal Max As Integer) As Boolean
            Try
                _TaskLastActivity = Now
                SyncLock _taskInf
                    With _taskInf
                        If (Not .TaskIsReady) Then
                            .TaskCurrent = Crnt
                            .TaskMax = Max
                            Return True
                        End If
                    End With
                    Return False
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Closes the task as successful and clears any earlier error code and message.
        ''' </summary>
        Public Function TaskClose() As Boolean
            Try
                _TaskLastActivity = Now
                SyncLock _taskInf
                    With _taskInf
                        .TaskIsReady = True
                        .TaskErrCode = 0
                        .TaskErrMsg = String.Empty
                        .TaskHasError = False
                    End With
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Successful close that also stores the final progress, for example 10 of 10.
        ''' </summary>
        Public Function TaskClose(ByVal Crnt As Integer,
                                  ByVal Max As Integer) As Boolean
            Try
                _TaskLastActivity = Now
                SyncLock _taskInf
                    With _taskInf
                        .TaskIsReady = True
                        .TaskErrCode = 0
                        .TaskErrMsg = String.Empty
                        .TaskHasError = False
                        .TaskMax = Max
                        .TaskCurrent = Crnt
                    End With
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Closing with an error always sets TaskHasError, even when ErrNr is 0.
        ''' </summary>
        Public Function TaskClose(ByVal ErrNr As Integer,
                                  ByVal Msg As String) As Boolean
            Try
                _TaskLastActivity = Now
                SyncLock _taskInf
                    With _taskInf
                        .TaskIsReady = True
                        .TaskErrCode = ErrNr
                        .TaskErrMsg = Msg
                        .TaskHasError = True
                    End With
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Error close that also records how far the task got, for example 4 of 10 steps.
        ''' </summary>
        Public Function TaskClose(ByVal Crnt As Integer,
                                  ByVal Max As Integer,
                                  ByVal ErrNr As Integer,
                                  ByVal Msg As String) As Boolean
            Try
                _TaskLastActivity = Now
                SyncLock _taskInf
                    With _taskInf
                        .TaskIsReady = True
                        .TaskErrCode = ErrNr
                        .TaskErrMsg = Msg
                        .TaskHasError = True
                        .TaskMax = Max
                        .TaskCurrent = Crnt
                    End With
                End SyncLock
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        ''' <summary>
        ''' The lock covers only reading the field; callers receive the same object the class keeps
        ''' updating.
        ''' </summary>
        Public ReadOnly Property TaskInfo() As KsDx2TaskInfo
            Get
                SyncLock _taskInf
                    Return _taskInf
                End SyncLock
            End Get
        End Property

        'Lifetime handling
        Public Function RemainValidSeconds() As Integer
            ' Does not refresh the activity time itself, so checking expiry does not keep a task
            ' alive.
            Try
                If (_TaskValidSec = 0) Then
                    Return 1 'unbegrenzt
                End If
                ' Example: lifetime 300 and last activity 120.4 s ago gives CInt(120.4) = 120 and
                ' a result of 180; 400 s idle gives -100, which is clamped to 0. CInt rounds
                ' halves to even, so 120.5 also becomes 120.
                Dim Retval As Integer = (_TaskValidSec -
                                         CInt(Now.Subtract(_TaskLastActivity).TotalSeconds))
                If (Retval < 0) Then
                    Retval = 0
                End If
                Return Retval
            Catch ex As Exception
                ' An overflow in CInt for a very long idle time lands here, and the task is
                ' reported as expired.
                Return 0
            End Try
        End Function

        ''' <summary>
        ''' Negative lifetimes are clamped to 0, which RemainValidSeconds treats as unlimited, so -5
        ''' gives a task that never expires.
        ''' </summary>
        Private WriteOnly Property ValidSecs() As Integer
            Set(ByVal value As Integer)
                If (value < 0) Then
                    value = 0
                End If
                _TaskValidSec = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Adds flags for forwarding a task to a server, plus request reassembly.
    ''' </summary>
    Public Class KsDx2TaskObjProxy : Inherits KsDx2TaskObj

#Region "Class members"

        ''' <summary>
        ''' True by default, so a task is treated as local until something sets IsLocal to False.
        ''' </summary>
        Private _IsLocal As Boolean = True
        Private _IsCrntHndld As Boolean = False
        Private _SentToServer As Boolean = False
        Private _AbortSentToServer As Boolean = False
        Private _SendAbortRqstToServer As Boolean = False
        ''' <summary>
        ''' Crypt object of the caller, stored here only for other code to read back.
        ''' </summary>
        Private _CallerCryptObj As IKsDx2CryptionInterf
        Private _RqstSvrTskInf As Boolean = False
#End Region

#Region "Own functions"
        Public Sub New(ByVal ValidSec As Integer,
                       ByVal TaskID As String)

            MyBase.New(ValidSec, TaskID)
        End Sub

        Public Sub New(ByVal Rqst As KsDx2Request)
            MyBase.New(Rqst)
        End Sub

        Public Sub New(ByVal Rqst As KsDx2Request,
                       ByVal ValidSec As Integer)
            MyBase.New(Rqst, ValidSec)
        End Sub

#End Region

#Region "Class functions"

        ''' <summary>
        ''' Ermitteln einer Datenanforderung 3-stufig oder proxied task
        ''' </summary>
        Public Property IsLocal() As Boolean
            Get
                Return _IsLocal
            End Get
            Set(ByVal value As Boolean)
                _IsLocal = value
            End Set
        End Property

        ''' <summary>
        ''' Ist der aktuelle Task schon bearbeitet worden? RqstRespHndl
        ''' </summary>
        Public Property IsCrntHandled() As Boolean
            Get
                Return _IsCrntHndld
            End Get
            Set(ByVal value As Boolean)
                _IsCrntHndld = value
            End Set
        End Property

        ''' <summary>
        ''' Wurde der Task vom Client im Task-Pool an den Server übertragen?
        ''' </summary>
        Public Property SentToServer() As Boolean
            Get
                Return _SentToServer
            End Get
            Set(ByVal value As Boolean)
                _SentToServer = value
            End Set
        End Property

        ''' <summary>
        ''' Taks wurde bereits an den Server gesendet.
        ''' TRUE == AbortTask == Task cancel
        ''' Aborted micht anfordern, wenn noch nicht an den Svr übertragen
        ''' </summary>
        Public Property AbortSentToServer() As Boolean
            Get
                Return _AbortSentToServer
            End Get
            Set(ByVal value As Boolean)
                _AbortSentToServer = value
            End Set
        End Property

        ''' <summary>
        ''' Wurde der Abort Request bereits versendet
        ''' </summary>
        Public Property SendAbortRqstToServer() As Boolean
            Get
                Return _SendAbortRqstToServer
            End Get
            Set(ByVal value As Boolean)
                _SendAbortRqstToServer = value
            End Set
        End Property

        Public Property TaskCallerCrypObj() As IKsDx2CryptionInterf
            Get
                Return _CallerCryptObj
            End Get
            Set(ByVal value As IKsDx2CryptionInterf)
                _CallerCryptObj = value
            End Set
        End Property

        ''' <summary>
        ''' Drains every queued request part, so the parts are consumed even when the check fails,
        ''' and a second call finds nothing.
        ''' </summary>
        Public Function GetTotalRequestData(ByRef Result As String) As Boolean
            Try
                GetTotalRequestData = True
                Dim DatPrtDict As New KsDx2DataPartDict
                ' Relies on the request having been complete before the call; parts that arrive
                ' afterwards are not included.
                Do While HasRequestData()
                    DatPrtDict.Add(NextRequstData())
                Loop
                ' Result is written only by GetTotalData, so when CheckData fails Result keeps
                ' whatever the caller passed in.
                If (DatPrtDict.CheckData()) Then
                    GetTotalRequestData = DatPrtDict.GetTotalData(Result)
                Else
                    GetTotalRequestData = False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Stream variant. DataIsBase64 is passed on to GetTotalData, which decides how the joined
        ''' data is written into the stream.
        ''' </summary>
        Public Function GetTotalRequestData(ByRef Result As IO.MemoryStream,
                                            ByVal DataIsBase64 As Boolean) As Boolean
            Try
                GetTotalRequestData = True
                Dim DatPrtDict As New KsDx2DataPartDict
                ' Same draining loop as the string overload, with the same consumption of parts.
                Do While HasRequestData()
                    DatPrtDict.Add(NextRequstData())
                Loop
                If (DatPrtDict.CheckData()) Then
                    GetTotalRequestData = DatPrtDict.GetTotalData(Result, DataIsBase64)
                Else
                    GetTotalRequestData = False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

    End Class

End Namespace
