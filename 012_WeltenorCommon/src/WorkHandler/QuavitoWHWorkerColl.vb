' Keeps a bounded, lock-guarded pool of workers that a derived class creates through NewWorker.
' GetNextFreeWorker returns the first pooled worker whose state is Idle or Created. It creates a
' new worker only when none is free and the pool is below MaxWorkers. CountFreeWorker counts the
' same two states under the same lock. Disposing the pool disposes and removes the workers it
' holds, one by one from the front.
Namespace WorkHandler

   Public MustInherit Class QuavitoWHWorkerColl
      Implements IDisposable

#Region "constant definitions"

      ''' <summary>
      ''' These are the bounds the MaxWorkers setter applies; the field _MaxWorkers starts at 10,
      ''' which lies inside them.
      ''' </summary>
      Protected Const cMINWORKERS As Integer = 3
      Protected Const cMAXWORKERS As Integer = 100

#End Region

#Region "Private variables"

      ''' <summary>
      ''' VB Collection of workers, indexed from 1. The search methods also use it as their lock
      ''' object.
      ''' </summary>
      Private _WrkColl As New Collection()
      Protected _MaxWorkers As Integer = 10
      Private disposedValue As Boolean = False        ' To detect redundant calls

#End Region

#Region "abstract methode implementation"

      ''' <summary>
      ''' Only GetNextFreeWorker calls this, and it does so while holding the pool lock. The worker
      ''' joins the pool only when IsOk comes back True; otherwise it is dropped.
      ''' </summary>
      Protected MustOverride Function NewWorker(ByRef IsOk As Boolean) As QuavitoWHWorkerClass

#End Region

#Region "Properties"

      Public Property MaxWorkers() As Integer
         Get
            Return _MaxWorkers
         End Get
         Set(ByVal value As Integer)
            ' Clamps the value into 3..100: 0 becomes 3, 250 becomes 100 and 12 stays 12. Lowering
            ' the value removes no existing worker; it only stops new ones being created while the
            ' count is at or above it.
            Select Case value
               Case Is < cMINWORKERS
                  _MaxWorkers = cMINWORKERS
               Case Is > cMAXWORKERS
                  _MaxWorkers = cMAXWORKERS
               Case Else
                  _MaxWorkers = value
            End Select
         End Set
      End Property

#End Region

#Region "public Methodes"
      ''' <summary>
      ''' Returns -1 instead of a count when enumeration throws, so a failure can be told apart from
      ''' having zero free workers.
      ''' </summary>
      Public Function CountFreeWorker() As Integer
         Try
            Dim Cntr As Integer = 0
            Dim Wrk As QuavitoWHWorkerClass
            SyncLock _WrkColl
               For Each Wrk In _WrkColl
                  If (Wrk.State = QuavitoWHWorkerStates.Idle) Or (Wrk.State = QuavitoWHWorkerStates.Created) Then
                     Cntr += 1
                  End If
               Next
            End SyncLock
            Return Cntr
         Catch ex As Exception
            Return -1
         End Try
      End Function

      Public Function GetNextFreeWorker() As QuavitoWHWorkerClass
         Try
            Dim Wrkr As QuavitoWHWorkerClass = Nothing
            Dim W As QuavitoWHWorkerClass
            SyncLock _WrkColl
               For Each W In _WrkColl
                  If (W.State = QuavitoWHWorkerStates.Idle) Or (W.State = QuavitoWHWorkerStates.Created) Then
                     Wrkr = W
                     Exit For
                  End If
               Next
               ' The search and the creation run inside the same lock, so two callers here can't
               ' both see room for one more worker and grow the pool past MaxWorkers.
               If (Wrkr Is Nothing) And (_WrkColl.Count < MaxWorkers) Then
                  Dim IsOk As Boolean = False
                  Wrkr = NewWorker(IsOk)
                  If Not IsOk Then
                     Wrkr = Nothing
                  Else
                     _WrkColl.Add(Wrkr)
                  End If
               End If
            End SyncLock
            Return Wrkr
         Catch ex As Exception
            ' Nothing can mean the pool was full with no free worker, NewWorker failed, or an
            ' exception was thrown.
            Return Nothing
         End Try
      End Function

#End Region

#Region "Private methodes"

      Private Sub DisposeMe()
         Try
            Dim Wrkr As QuavitoWHWorkerClass = Nothing
            ' Removes index 1 of the Collection until it is empty. If a worker's Dispose throws,
            ' the loop stops and the remaining workers stay in the pool.
            While _WrkColl.Count > 0
               Wrkr = _WrkColl(1)
               Wrkr.Dispose()
               Wrkr = Nothing
               _WrkColl.Remove(1)
            End While
         Catch ex As Exception
         End Try
      End Sub

#End Region

#Region " IDisposable Support "
      ''' <summary>
      ''' disposedValue is set even when disposing is False, so later calls skip cleanup. DisposeMe
      ''' runs only when the first call passes True.
      ''' </summary>
      Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
         If Not Me.disposedValue Then
            If disposing Then
               DisposeMe()
            End If
         End If
         Me.disposedValue = True
      End Sub

      Public Overloads Sub Dispose() Implements IDisposable.Dispose
         ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
         Dispose(True)
         GC.SuppressFinalize(Me)
      End Sub
#End Region

   End Class

End Namespace
