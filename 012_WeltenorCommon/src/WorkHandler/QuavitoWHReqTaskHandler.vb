' Keeps per-request work in two queues, one for outgoing items and one for incoming items, plus a
' keyed set of such tasks that workers draw from. A task takes its request ID from the first item
' added through AddSendItm or AddReceiveItm, and stamps its activity times, which decide when it
' counts as timed out. The collection stores tasks by request ID and gives a worker the first
' unclaimed task that has pending data, by writing its WorkerID. Every so many adds or hand-outs,
' it sweeps out tasks that are ready on both sides or idle too long.
#Region " --- Imports "


Imports System
Imports System.Collections.Generic

#End Region

Namespace WorkHandler

#Region " --- Class/Modul QuavitoWHReqTaskHandler "

  Public Class QuavitoWHReqTaskHandler

#Region " --- Constructor & Destructors "

    Public Sub New()

      MyBase.New()

    End Sub

    '''' Constructor ...
    Public Sub New(ByVal Data As QuavitoWHdataItem, ByVal IsSend As Boolean)

      ' VB runs the field initializers after MyBase.New, so both item collections exist before the
      ' item below is queued.
      MyBase.New()

      ' Items queued here skip the RequestID check and the timestamps used by AddSendItm and
      ' AddReceiveItm, so RequestID stays empty until a later add fills it; Nothing leaves both
      ' queues empty.
      If Not Data Is Nothing Then
        If IsSend Then
          _SendItmColl.AddRequest(Data)
        Else
          _ReceiveItmColl.AddRequest(Data)
        End If
      Else
        ' No item - no data ...
      End If

    End Sub

#End Region

#Region " --- Private Local Vairables and Methods "

    ' Collections for send and receive items ...
    Private _ReceiveItmColl As QuavitoWHItemColl = New QuavitoWHItemColl
    Private _SendItmColl As QuavitoWHItemColl = New QuavitoWHItemColl

    ''' <summary>
    ''' Empty means no worker has claimed the task; GetNextFreeTask only hands out tasks whose
    ''' WorkerID is empty.
    ''' </summary>
    Private _WorkerID As String = String.Empty
    Private _RequstID As String = String.Empty

    ''' <summary>
    ''' _LastActivity moves on every add, take and worker change; the send and receive stamps move
    ''' only on adds to their own side, and the IsDead functions compare each stamp against
    ''' _ActivityTimeOut.
    ''' </summary>
    Private _LastActivity As DateTime = Now
    Private _LastSendActivity As DateTime = Now
    Private _LastRecActivity As DateTime = Now

    ''' <summary>
    ''' Seconds; AddReqTask overwrites this with the collection's value.
    ''' </summary>
    Private _ActivityTimeOut As Integer = 300 ' 5min

#End Region

#Region " --- Public Properties, Events, Functions, ... "

    Public Property WorkerID() As String
      Get
        Return _WorkerID
      End Get
      Set(ByVal value As String)

        ' Concatenating with String.Empty turns Nothing into an empty string before trimming, so "
        ' w1 " is stored as "w1"; an unchanged value leaves _LastActivity alone.
        value = (String.Empty & value).Trim

        If Not value.Equals(_WorkerID) Then
          _LastActivity = Now
          _WorkerID = (String.Empty & value).Trim
        End If

      End Set
    End Property

    Public ReadOnly Property RequestID() As String
      Get
        Return _RequstID
      End Get
    End Property

    '''' Methods ...
    '''' Add request item to collection-objects 
    Public Function AddSendItm(ByVal Data As QuavitoWHdataItem) As Boolean

      ''' Be thread safe!
      SyncLock _SendItmColl

        AddSendItm = True

        _LastActivity = Now
        _LastSendActivity = Now

        ' An item without a RequestID is refused and not queued, although the stamps above have
        ' already moved; a Data of Nothing throws here, because no Try wraps this function.
        If String.IsNullOrEmpty(Data.RequestID) Then
          AddSendItm = False
        Else
          ' The first item's RequestID becomes the task's request ID when none is set yet. The
          ' worker ID stays empty until GetNextFreeTask hands this task out.
          If String.IsNullOrEmpty(_RequstID) Then
            _RequstID = Data.RequestID
          Else
          End If

          AddSendItm = _SendItmColl.AddRequest(Data)

        End If

      End SyncLock

    End Function

    '''' Add request item to collection-objects 
    Public Function AddReceiveItm(ByVal Data As QuavitoWHdataItem) As Boolean

      ''' Be thread safe!
      SyncLock _ReceiveItmColl

        ' Same rules as AddSendItm: stamp first, reject an empty RequestID, and fill an empty
        ' request ID.
        _LastActivity = Now
        _LastRecActivity = Now

        AddReceiveItm = True

        If String.IsNullOrEmpty(Data.RequestID) Then
          AddReceiveItm = False
        Else
          If String.IsNullOrEmpty(_RequstID) Then
            _RequstID = Data.RequestID
          Else
          End If

          AddReceiveItm = _ReceiveItmColl.AddRequest(Data)

        End If

      End SyncLock

    End Function

    Public Function GetNextReceiveItm() As QuavitoWHdataItem

      Try

        _LastActivity = Now

        SyncLock _ReceiveItmColl

          ' Returning from inside SyncLock still releases the lock; an exception from the
          ' collection yields Nothing instead.
          Return _ReceiveItmColl.RemRequest()

        End SyncLock

      Catch ex As Exception

        Return Nothing

      End Try

    End Function

    Public Function GetNextSendItm() As QuavitoWHdataItem

      Try

        _LastActivity = Now

        SyncLock _SendItmColl

          Return _SendItmColl.RemRequest()

        End SyncLock

      Catch ex As Exception

        Return Nothing

      End Try

    End Function

    Public Function GetLastActivitySeconds() As Integer

      ' TotalSeconds is a Double, and the implicit conversion to Integer rounds to the nearest
      ' value, so 89.6 seconds reports 90.
      Return Now.Subtract(_LastActivity).TotalSeconds

    End Function

    Public Function GetLastSendActivitySeconds() As Integer

      Return Now.Subtract(_LastSendActivity).TotalSeconds

    End Function

    Public Function GetLastRecActivitySeconds() As Integer

      Return Now.Subtract(_LastRecActivity).TotalSeconds

    End Function
    Public Function IsDead() As Boolean

      ' The test is strictly greater: with the default 300, a task idle for exactly 300 seconds is
      ' still alive, and one idle for 300.4 is dead.
      Return Now.Subtract(_LastActivity).TotalSeconds > _ActivityTimeOut

    End Function
    Public Function IsDeadSend() As Boolean

      Return Now.Subtract(_LastSendActivity).TotalSeconds > _ActivityTimeOut

    End Function
    Public Function IsDeadRec() As Boolean

      Return Now.Subtract(_LastRecActivity).TotalSeconds > _ActivityTimeOut

    End Function


    ''' <summary>
    ''' Each of these queries locks the same collection that the add and take methods lock, so it
    ''' never reads a change that is only half done.
    ''' </summary>
    Public ReadOnly Property HasReceiveItems() As Boolean
      Get
        SyncLock _ReceiveItmColl

          Return _ReceiveItmColl.HasData

        End SyncLock

      End Get
    End Property

    Public ReadOnly Property HasSendItems() As Boolean
      Get
        SyncLock _SendItmColl

          Return _SendItmColl.HasData

        End SyncLock

      End Get
    End Property


    Public ReadOnly Property ReceiveIsReady() As Boolean
      Get
        SyncLock _ReceiveItmColl

          Return _ReceiveItmColl.IsReady

        End SyncLock

      End Get
    End Property

    Public ReadOnly Property SendIsReady() As Boolean
      Get
        SyncLock _SendItmColl

          Return _SendItmColl.IsReady

        End SyncLock

      End Get
    End Property

    ''' <summary>
    ''' Clamped to 10–3600 seconds: 5 becomes 10, 7200 becomes 3600, and 120 stays 120.
    ''' </summary>
    Public WriteOnly Property ActivityTimeOut() As Integer
      Set(ByVal value As Integer)

        If value < 10 Then
          _ActivityTimeOut = 10
        ElseIf value > 60 * 60 Then
          _ActivityTimeOut = 60 * 60         ' 1 hour
        Else
          _ActivityTimeOut = value
        End If


      End Set
    End Property


#End Region

  End Class

#End Region

  Public Class QuavitoHWReqTaskColl

#Region " --- Constructor, Destructor, Dispose ... "

    Public Sub New()

      MyBase.New()

    End Sub

#End Region

#Region " --- Private Local Vairables and Methods "

    '''' Collection of workers ...
    Private _ReqTsks As Dictionary(Of String, QuavitoWHReqTaskHandler) = New Dictionary(Of String, QuavitoWHReqTaskHandler)

    ''' <summary>
    ''' The counter counts down from _ReorgLvl; with the default 20, the twentieth call to
    ''' AddReqTask or GetNextFreeTask takes it to 0 and triggers Reorg, which resets it.
    ''' </summary>
    Private _ReorgLvl As Integer = 20, _ReorgCntr As Integer = 20
    Private _ActivityTimeOut As Integer = 300 ' 5 min

#End Region

#Region " --- Public Properties, Events, Functions, ... "

    ''' <summary>
    ''' Uses the same clamp as the task's setter; AddReqTask copies the value only into tasks added
    ''' later, while Reorg reads it for every task.
    ''' </summary>
    Public Property ActivityTimeOut() As Integer
      Get
        Return _ActivityTimeOut
      End Get
      Set(ByVal value As Integer)

        If value < 10 Then
          _ActivityTimeOut = 10
        ElseIf value > 60 * 60 Then
          _ActivityTimeOut = 60 * 60         ' 1 hour
        Else
          _ActivityTimeOut = value
        End If

      End Set
    End Property
    ''' <summary>
    ''' Clamped to 5–2000; the new level takes effect when Reorg next copies it into the countdown.
    ''' </summary>
    Public Property ReorgLevel() As Integer
      Get
        Return _ReorgLvl
      End Get
      Set(ByVal value As Integer)

        If value < 5 Then
          _ReorgLvl = 5
        ElseIf value > 2000 Then
          _ReorgLvl = 2000
        Else
          _ReorgLvl = value
        End If

      End Set
    End Property

    '''' Properties ...
    Default Public ReadOnly Property Item(ByVal RqstID As String) As QuavitoWHReqTaskHandler
      Get

        Try

          SyncLock _ReqTsks

            ' A RqstID of Nothing makes ContainsKey throw, and the Catch turns that into Nothing,
            ' the same result as an unknown ID.
            If _ReqTsks.ContainsKey(RqstID) Then Return _ReqTsks(RqstID)

            ' Not defined ...
            Return Nothing

          End SyncLock

        Catch ex As Exception

          Return Nothing

        End Try

      End Get
    End Property

    Public ReadOnly Property Count() As Integer
      Get
        Return _ReqTsks.Count
      End Get
    End Property

    '''' Methods ...
    '''' Add request task to collection
    Public Function AddReqTask(ByVal RqstTsk As QuavitoWHReqTaskHandler) As Boolean

      Try

        AddReqTask = True

        ' The sweep runs before this task is inserted, and it takes the lock itself, so it can't
        ' remove the new task.
        _ReorgCntr -= 1
        If _ReorgCntr < 1 Then Reorg()

        SyncLock _ReqTsks

          ' If the ID is already present, the stored task stays in place and False is returned;
          ' otherwise the task's timeout is replaced with the collection's before other callers
          ' can see it.
          If Not _ReqTsks.ContainsKey(RqstTsk.RequestID) Then
            RqstTsk.ActivityTimeOut = ActivityTimeOut
            _ReqTsks.Add(RqstTsk.RequestID, RqstTsk)
          Else
            ' Request task with same ID alreay present ...
            AddReqTask = False
          End If

        End SyncLock

      Catch ex As Exception

        Return False ' Exception ...

      End Try

    End Function

    Public Function RemoveReqTask(ByVal ReqID As String) As Boolean

      Try

        RemoveReqTask = True

        SyncLock _ReqTsks
          ' Dictionary.Remove ignores a missing key, so an unknown ID still returns True; only an
          ' exception, such as one from a Nothing ID, gives False.
          _ReqTsks.Remove(ReqID)
        End SyncLock

      Catch ex As Exception

        Return False ' Exception ...

      End Try

    End Function

    '''' Reorg ...
    Public Function Reorg() As Boolean

      Try

        Reorg = True

        ''' Check for removable entries ...
        SyncLock _ReqTsks

          ''' Where to remove ...
          Dim ColToRem As Collection = New Collection

          ' Investigate all items ...
          For Each ReqTsk As QuavitoWHReqTaskHandler In _ReqTsks.Values

            ' Locks the dictionary first and then each task, the same order that GetNextFreeTask
            ' uses.
            SyncLock ReqTsk

              ' A task is removed when both sides report ready, or when its general activity stamp
              ' is older than the timeout; a task last touched 400 seconds ago is removed under
              ' the default 300.
              If ReqTsk.SendIsReady And ReqTsk.ReceiveIsReady Then
                ' No daten - remove this item ...
                ColToRem.Add(ReqTsk.RequestID)
              ElseIf ReqTsk.GetLastActivitySeconds > _ActivityTimeOut Then
                ' Timed out - remove this item ...
                ColToRem.Add(ReqTsk.RequestID)
              End If

            End SyncLock

          Next

          ' Removal waits until the loop ends, because changing a Dictionary while enumerating its
          ' Values throws InvalidOperationException.
          For Each ItmToRem As String In ColToRem
            _ReqTsks.Remove(ItmToRem)
          Next

          _ReorgCntr = _ReorgLvl

        End SyncLock

      Catch ex As Exception

        Return False

      End Try

    End Function

    Public Function GetNextFreeTask(ByVal WorkerID As String) As QuavitoWHReqTaskHandler

      Try

        _ReorgCntr -= 1
        If _ReorgCntr < 1 Then Reorg()

        Dim RemSessObj As QuavitoWHReqTaskHandler = Nothing
        Dim CheckAllItems As Boolean = True

        SyncLock _ReqTsks

          For Each SessObj As QuavitoWHReqTaskHandler In _ReqTsks.Values

            SyncLock SessObj

              ' Claims the first task met in enumeration that has pending data on either side and
              ' no worker; setting WorkerID also refreshes its activity stamp, and later calls
              ' skip it.
              If Not (SessObj.SendIsReady And
                SessObj.ReceiveIsReady) And
                String.IsNullOrEmpty(SessObj.WorkerID) Then
                ' Pending data and no worker assigned yet ...

                ' Set worker ID ...
                SessObj.WorkerID = WorkerID
                RemSessObj = SessObj

                CheckAllItems = False

              End If

            End SyncLock

            If Not CheckAllItems Then Exit For

          Next

        End SyncLock

        ' Nothing when no task qualifies, and also on any exception.
        Return RemSessObj


      Catch ex As Exception

        Return Nothing ' Exception ...

      End Try

    End Function

#End Region

  End Class

End Namespace
