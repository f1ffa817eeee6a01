Imports System.Collections.ObjectModel
Imports System.Runtime.CompilerServices

''' <summary>
''' Keeps task handlers keyed by TaskID. Every dictionary access takes SyncLock on _Dict. Finished
''' handlers without entries are dropped by ReorgData on the next add, lookup or fetch.
''' </summary>
Public Class KsProgressHandler

    Private ReadOnly _Dict As New Dictionary(Of String, KsPrgrTaskHdlr)

    ''' <summary>
    ''' Adds a task to the handler dictionary. Only successful, if no task with the same ID is already in the dictionary.
    ''' At the same time, the state of the given TaskHandler will be set to "Waiting"</summary>
    ''' <param name="TskHdl"></param>
    ''' <returns>True, if the task could be added, false otherwise</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function AddTaskHandler(ByVal TskHdl As KsPrgrTaskHdlr) As Boolean
        Try
            Dim xRC As Boolean = True
            SyncLock _Dict
                ' For a duplicate ID, Exit Function leaves the function's return value at its
                ' default, False. The existing entry stays, and the given handler's state is not
                ' touched.
                If _Dict.ContainsKey(TskHdl.TaskID) Then
                    xRC = False
                    Exit Function
                End If
                ' The state is set before the handler becomes visible, so GetOldestUnhandledTask
                ' can pick it up at once.
                TskHdl.LatestState = KsPrgrStates.Waiting
                _Dict.Add(TskHdl.TaskID, TskHdl)
            End SyncLock
            Call ReorgData()
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks, whether the given task is in the Dictionary or not
    ''' </summary>
    ''' <param name="TskID"></param>
    ''' <returns>True, if the task ID is already in the dictionary. False otherwise.</returns>
    ''' <remarks></remarks>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ContainsTask(ByVal TskID As String) As Boolean
        Try
            ' ReorgData runs first, so a finished task with no entries already reports False here.
            Call ReorgData()
            SyncLock _Dict
                Return _Dict.ContainsKey(TskID)
            End SyncLock
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the Waiting task with the earliest StartDate, or Nothing if none is waiting. The
    ''' handler stays in the dictionary and keeps its state. On equal dates the first one enumerated
    ''' wins, because the comparison is strict.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function GetOldestUnhandledTask() As KsPrgrTaskHdlr
        Try
            Dim xRC As KsPrgrTaskHdlr
            SyncLock _Dict
                Dim xDate As Date = Date.MaxValue
                Dim xID As String = String.Empty
                For Each xTmp As KsPrgrTaskHdlr In _Dict.Values
                    If (xTmp.LatestState = KsPrgrStates.Waiting) Then
                        If (xTmp.StartDate < xDate) Then
                            xID = xTmp.TaskID
                            xDate = xTmp.StartDate
                        End If
                    End If
                Next
                If (Not String.IsNullOrEmpty(xID)) Then
                    xRC = _Dict.Item(xID)
                Else
                    xRC = Nothing
                End If
            End SyncLock
            Call ReorgData()
            Return xRC
        Catch e As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the task handler with the given task ID from the dictionary
    ''' </summary>
    ''' <param name="TaskId"></param>
    ''' <value>The task handler dor the given task ID</value>
    ''' <returns>The existing task handler if the dictionary contains a task handler for the given task ID or nothing otherwise</returns>
    ''' <remarks></remarks>
    Default Public ReadOnly Property GetTask(ByVal TaskId As String) As KsPrgrTaskHdlr
        Get
            ' An unknown ID throws KeyNotFoundException, which is caught and gives Nothing. No
            ' ReorgData runs here, so finished tasks are still returned.
            Try
                SyncLock _Dict
                    Return _Dict.Item(TaskId)
                End SyncLock
            Catch e As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Deletes all dictionary entries
    ''' </summary>
    ''' <returns>True, if the dictionary was successfully cleared</returns>
    ''' <remarks></remarks>
    Public Function Clear() As Boolean
        Try
            Dim xRC As Boolean = True
            SyncLock _Dict
                _Dict.Clear()
            End SyncLock
            Return xRC
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Delete all task handlers from dictionary which are finished and without data entries
    ''' </summary>
    ''' <remarks>Should only be called internally</remarks>
    Private Sub ReorgData()
        Try
            SyncLock _Dict
                ' The IDs are collected first because removing from a Dictionary while enumerating
                ' its Values throws InvalidOperationException.
                Dim xTmpCOl As New Collection
                For Each xHdl As KsPrgrTaskHdlr In _Dict.Values
                    ' "And" does not short-circuit, so EntryCount is read even for handlers that
                    ' are not ready.
                    If (xHdl.IsReady And xHdl.EntryCount = 0) Then
                        xTmpCOl.Add(xHdl.TaskID)
                    End If
                Next
                Dim xItem As String
                For Each xItem In xTmpCOl
                    _Dict.Remove(xItem)
                Next
            End SyncLock
        Catch e As Exception
        End Try
    End Sub


End Class
