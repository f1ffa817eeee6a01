' Keeps the task objects of one connection, both KsDx2TaskObj and KsDx2TaskObjProxy items, in the
' order AddTask appends them, and AddTask refuses a TaskID that is already present. Tasks receive
' request or response data by TaskID through AddDataToTask. Once a task's request data is complete
' and it is neither in progress nor ready, the ...ToHandle members report and hand it out, with
' plain and proxy tasks handled separately. Remove drops a task by ID. The Synchronized members
' lock the instance and then _ThrdObj, while the two indexers take only _ThrdObj, so no member
' takes _ThrdObj before the instance; data is added under a further lock on the task itself.
Imports System
Imports System.Collections.Generic
Imports System.Runtime.CompilerServices

Namespace DEX2

  ''' <summary>DEX2-Collection für [KsDx2TaskObj]-Objekte.</summary>
  Public Class KsDx2TaskObjCollection : Inherits CollectionBase

    ''' <summary>
    ''' This second lock is taken by each member that walks the list. Monitor locks are re-entrant
    ''' for the same thread, so AddTask can call ContainsTask while holding both the instance and
    ''' this object.
    ''' </summary>
    Private _ThrdObj As Object = New Object()
    Private _ConnID As String = String.Empty


    Public Sub New(ByVal CnnID As String)
      ' Concatenating with String.Empty makes a Nothing ID become "" before Trim.
      _ConnID = (String.Empty + CnnID).Trim
    End Sub

    Public ReadOnly Property ConnID() As String
      Get
        Return _ConnID
      End Get
    End Property

    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function AddTask(ByVal Task As KsDx2TaskObj) As Boolean
      Try
        SyncLock _ThrdObj
          ' Rejects Nothing, the same instance already listed, and any task whose TaskID is
          ' already present. A TaskInfo of Nothing throws inside the lock and ends as False.
          If Task Is Nothing Then Return False
          If Not List.Contains(Task) Then
            If Not Me.ContainsTask(Task.TaskInfo.TaskID) Then
              List.Add(Task)
              Return True
            Else
              Return False
            End If
          Else
            Return False
          End If
        End SyncLock
      Catch ex As Exception
        '' #### Fehler beim Hinzufügen eines TaskObjects ####
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Same rules for proxies. Plain and proxy tasks share one ID space, so a proxy cannot reuse a
    ''' plain task's TaskID.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function AddTask(ByVal Task As KsDx2TaskObjProxy) As Boolean
      Try
        SyncLock _ThrdObj
          If Task Is Nothing Then Return False
          If Not List.Contains(Task) Then
            If Not Me.ContainsTask(Task.TaskInfo.TaskID) Then
              List.Add(Task)
              Return True
            Else
              Return False
            End If
          Else
            Return False
          End If
        End SyncLock
      Catch ex As Exception
        '' #### Fehler beim Hinzufügen eines TaskObjects ####
        Return False
      End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function Remove(ByVal TaskID As String) As Boolean
      Try
        SyncLock _ThrdObj
          If String.IsNullOrEmpty(TaskID) Then Return False
          Dim TskObj As KsDx2TaskObj = Nothing
          ' Only the first match is taken, and the loop is left before List.Remove, because
          ' changing the list while For Each enumerates it would throw.
          For Each Tsk As KsDx2TaskObj In Me
            If Tsk.TaskInfo.TaskID.Equals(TaskID) Then
              TskObj = Tsk
              Exit For
            End If
          Next
          If TskObj Is Nothing Then
            Return False
          Else
            Me.List.Remove(TskObj)
            TskObj = Nothing
            Return True
          End If
        End SyncLock
      Catch ex As Exception
        '' #### Fehler beim Entfernen ####
        Return False
      End Try
    End Function

#Region " DEX2-Task(s) bereitstellen "

    ''' <summary>
    ''' Returns a plain task by ID; an unknown ID, a proxy with that ID, or any error gives Nothing.
    ''' Returning inside SyncLock still releases _ThrdObj.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal TaskId As String) As KsDx2TaskObj
      Get
        SyncLock _ThrdObj
          Try
            Dim Task As KsDx2TaskObj = Nothing
            For Each Task In Me
              If Task.TaskInfo.TaskID.Equals(TaskId) Then
                If TypeOf Task Is KsDx2TaskObjProxy Then
                  Return Nothing
                Else
                  Return Task
                End If
              End If
            Next
          Catch ex As Exception
            '' #### Fehler
            Return Nothing
          End Try
        End SyncLock
        Return Nothing
      End Get
    End Property

    ''' <summary>
    ''' Mirror of Item: only a proxy with the ID is returned, while a plain task with it gives
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property ItemProxy(ByVal TaskId As String) As KsDx2TaskObjProxy
      Get
        SyncLock _ThrdObj
          Try
            Dim Task As KsDx2TaskObj = Nothing
            For Each Task In Me
              If Task.TaskInfo.TaskID.Equals(TaskId) Then
                If TypeOf Task Is KsDx2TaskObjProxy Then
                  Return DirectCast(Task, KsDx2TaskObjProxy)
                Else
                  Return Nothing
                End If
              End If
            Next
          Catch ex As Exception
            '' #### Fehler
            Return Nothing
          End Try
        End SyncLock
        Return Nothing
      End Get
    End Property

    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function AddDataToTask(ByVal Data As KsDx2Request) As Boolean
      Try
        SyncLock _ThrdObj
          If Data Is Nothing Then Return False
          Dim Task As KsDx2TaskObj = Nothing
          Dim TskId As String = String.Empty
          With Data
            TskId = .TaskID
          End With
          ' Data goes to the first task whose TaskID equals the request's. That task itself is
          ' locked, so other code holding a lock on the same task object waits, and Task.Add's
          ' result is returned as is. No matching task gives False.
          For Each Task In Me
            If Task.TaskInfo.TaskID = TskId Then
              SyncLock Task
                If Task.Add(Data) Then
                  Return True
                Else
                  Return False
                End If
              End SyncLock
            End If
          Next
          Return False
        End SyncLock
      Catch ex As Exception
        Return False
      End Try
    End Function

    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function AddDataToTask(ByVal TskID As String, ByVal Data As KsDx2DataPart) As Boolean
      Try
        ' An empty ID, a missing part or a part with empty Data text is turned away before
        ' _ThrdObj is taken; the instance lock from Synchronized is already held at this point.
        If String.IsNullOrEmpty(TskID) Then Return False
        If Data Is Nothing Then Return False
        If String.IsNullOrEmpty(Data.Data) Then Return False
        SyncLock _ThrdObj
          If Data Is Nothing Then Return False
          Dim Task As KsDx2TaskObj = Nothing
          For Each Task In Me
            If Task.TaskInfo.TaskID = TskID Then
              SyncLock Task
                If Task.AddRspData(Data) Then
                  Return True
                Else
                  Return False
                End If
              End SyncLock
            End If
          Next
          Return False
        End SyncLock
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Same as the two-argument overload, but TskCrnt and TskMax are handed unchanged to
    ''' AddRspData.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function AddDataToTask(ByVal TskID As String, ByVal Data As KsDx2DataPart, _
                                  ByVal TskCrnt As Integer, ByVal TskMax As Integer) As Boolean
      Try
        If String.IsNullOrEmpty(TskID) Then Return False
        If Data Is Nothing Then Return False
        If String.IsNullOrEmpty(Data.Data) Then Return False
        SyncLock _ThrdObj
          If Data Is Nothing Then Return False
          Dim Task As KsDx2TaskObj = Nothing
          For Each Task In Me
            If Task.TaskInfo.TaskID = TskID Then
              SyncLock Task
                If Task.AddRspData(Data, TskCrnt, TskMax) Then
                  Return True
                Else
                  Return False
                End If
              End SyncLock
            End If
          Next
          Return False
        End SyncLock
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Wraps the values into a KsDx2DataPart whose constructor takes IsDataComplete before Start
    ''' and Ende. Locking comes from the overload it calls.
    ''' </summary>
    Public Function AddDataToTask(ByVal TskID As String, ByVal RspData As String, ByVal Start As ULong, _
                                  ByVal Ende As ULong, ByVal IsDataComplete As Boolean) As Boolean
      Return AddDataToTask(TskID, New KsDx2DataPart(RspData, IsDataComplete, Start, Ende))
    End Function

    Public Function AddDataToTask(ByVal TskID As String, ByVal RspData As String, ByVal Start As ULong, _
                                  ByVal Ende As ULong, ByVal IsDataComplete As Boolean, ByVal TskCrnt As Integer, _
                                  ByVal TskMax As Integer) As Boolean
      Return AddDataToTask(TskID, New KsDx2DataPart(RspData, IsDataComplete, Start, Ende), TskCrnt, TskMax)
    End Function

    ''' <summary>
    ''' Picks the first plain task in list order whose request data is complete, that is not in
    ''' progress and whose TaskInfo is not ready. It changes no task state, so repeated calls return
    ''' the same object until one of those flags changes.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function GetTskObjToHandle() As KsDx2TaskObj
      Try
        ' An empty collection exits before _ThrdObj is taken.
        If Me.Count = 0 Then Return Nothing
        SyncLock _ThrdObj
          Dim TOBJ As KsDx2TaskObj = Nothing
          For Each TOBJ In Me
            ' And, not AndAlso, so all three conditions are evaluated for every task looked at.
            If (TOBJ.RequestDataComplete = True) And (TOBJ.IsInProgress = False) And (TOBJ.TaskInfo.TaskIsReady = False) Then
              If Not TypeOf TOBJ Is KsDx2TaskObjProxy Then
                Return TOBJ
              End If
            End If
          Next
          Return Nothing
        End SyncLock
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Same selection as GetTskObjToHandle, restricted to proxy tasks.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function GetProxyTskObjToHandle() As KsDx2TaskObjProxy
      Try
        If Me.Count = 0 Then Return Nothing
        SyncLock _ThrdObj
          Dim TOBJ As KsDx2TaskObj = Nothing
          For Each TOBJ In Me
            If (TOBJ.RequestDataComplete = True) And (TOBJ.IsInProgress = False) And (TOBJ.TaskInfo.TaskIsReady = False) Then
              If TypeOf TOBJ Is KsDx2TaskObjProxy Then
                Return DirectCast(TOBJ, KsDx2TaskObjProxy)
              End If
            End If
          Next
          Return Nothing
        End SyncLock
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>
    ''' Uses the same test as GetTskObjToHandle, so it is True exactly when that method would return
    ''' a task at this moment.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function HasTaskToHandle() As Boolean
      Try
        If Me.Count = 0 Then Return False
        SyncLock _ThrdObj
          Dim TOBJ As KsDx2TaskObj = Nothing
          For Each TOBJ In Me
            If (TOBJ.RequestDataComplete = True) And (TOBJ.IsInProgress = False) And (TOBJ.TaskInfo.TaskIsReady = False) Then
              If Not TypeOf TOBJ Is KsDx2TaskObjProxy Then
                Return True
              End If
            End If
          Next
          Return False
        End SyncLock
      Catch ex As Exception
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Proxy counterpart of HasTaskToHandle, matching GetProxyTskObjToHandle.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function HasProxyTaskToHandle() As Boolean
      Try
        If Me.Count = 0 Then Return False
        SyncLock _ThrdObj
          Dim TOBJ As KsDx2TaskObj = Nothing
          For Each TOBJ In Me
            If (TOBJ.RequestDataComplete = True) And (TOBJ.IsInProgress = False) And (TOBJ.TaskInfo.TaskIsReady = False) Then
              If TypeOf TOBJ Is KsDx2TaskObjProxy Then
                Return True
              End If
            End If
          Next
          Return False
        End SyncLock
      Catch ex As Exception
        Return False
      End Try
    End Function

#End Region

    ''' <summary>
    ''' Counts plain and proxy tasks alike; an empty or Nothing ID gives False.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function ContainsTask(ByVal TskID As String) As Boolean
      Try
        If String.IsNullOrEmpty(TskID) Then Return False
        SyncLock _ThrdObj
          Dim TOBJ As KsDx2TaskObj = Nothing
          For Each TOBJ In Me
            If TOBJ.TaskInfo.TaskID = TskID Then
              Return True
            End If
          Next
          Return False
        End SyncLock
      Catch ex As Exception
        Return False
      End Try
    End Function

  End Class

End Namespace
