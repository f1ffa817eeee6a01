' Holds a first-in, first-out queue of transport container files, and accepts only files that
' exist and that KsDataTrnspContainer.IsTransportContainer recognises. A key collection of
' upper-cased full paths is kept in step with the base queue, so the same path can't be queued
' twice in any letter case. Enqueue reports failure as False instead of throwing. Dequeue and
' DequeueAsContainer return Nothing when the queue is empty, the file has vanished or the
' container can't be read.
Namespace Transport

    Public Class KsDataTrnspFileInfoQueue
        Inherits Queue(Of System.IO.FileInfo)

        Private _KeyCol As New Collection

        ''' <summary>
        ''' Clears both stores together, so a cleared path can be queued again.
        ''' </summary>
        Public Shadows Sub Clear()
            Try
                MyBase.Clear()
                _KeyCol.Clear()
            Catch ex As Exception

            End Try
        End Sub

        Public Shadows Function Enqueue(ByVal FileName As String) As Boolean
            Try
                Enqueue = True
                Dim NFI As New System.IO.FileInfo(FileName)
                Enqueue = Enqueue(NFI)
            Catch ex As Exception
                Enqueue = False
            End Try
        End Function


        Public Shadows Function Enqueue(ByVal FileInfo As System.IO.FileInfo) As Boolean
            Try
                Enqueue = True
                If FileInfo Is Nothing Then : Enqueue = False : Exit Function : End If
                FileInfo.Refresh()
                If Not FileInfo.Exists Then : Enqueue = False : Exit Function : End If
                If Not KsDataTrnspContainer.IsTransportContainer(FileInfo) Then : Enqueue = False : Exit Function : End If
                ' The key is added before the base enqueue, so a duplicate such as C:\A.dat after
                ' c:\a.dat makes Add throw and the file never reaches the queue.
                _KeyCol.Add(FileInfo.FullName, FileInfo.FullName.ToUpper)
                MyBase.Enqueue(FileInfo)
            Catch ex As Exception
                Enqueue = False
            End Try
        End Function

        Public Shadows Function Dequeue() As System.IO.FileInfo
            Try
                If MyBase.Count = 0 Then : Return Nothing : End If
                Dequeue = MyBase.Dequeue
                Try
                    ' The key is removed even if the file turns out to be missing, so that path
                    ' can be queued again later.
                    _KeyCol.Remove(Dequeue.FullName.ToUpper)
                Catch ex As Exception
                End Try
                ' The file may have been deleted while it waited, and it stays dequeued even when
                ' Nothing is returned.
                Dequeue.Refresh()
                If Not Dequeue.Exists Then
                    Return Nothing
                End If
            Catch ex As Exception
                Dequeue = Nothing
            End Try
        End Function

        Public Function DequeueAsContainer() As KsDataTrnspContainer
            Try
                If MyBase.Count = 0 Then : Return Nothing : End If
                Dim nFI As System.IO.FileInfo = Me.Dequeue
                If nFI IsNot Nothing Then
                    DequeueAsContainer = New KsDataTrnspContainer()
                    ' A file that fails to read is dropped, not put back in the queue.
                    If Not DequeueAsContainer.ReadFromFile(nFI) Then
                        Return Nothing
                    End If
                    Exit Function
                End If
                Return Nothing
            Catch ex As Exception
                DequeueAsContainer = Nothing
                Exit Function
            End Try
        End Function
    End Class
End Namespace
