' Holds an ordered set of KsDataRowSetExt1 row sets in a Visual Basic Collection and writes them
' to, or reads them back from, one stream or file. Writing appends each row set's own stream
' output in insertion order. Reading clears the set, then reads row sets one after another from
' the same stream until one read returns False. Members report failure by returning False or
' Nothing rather than throwing.
Option Explicit On
Option Strict On

Imports System
Imports System.IO

Namespace Data

    Public Class KsMultiRowSetHandlerExt1

        ''' <summary>
        ''' A Visual Basic Collection: indices are 1-based and string keys are compared without
        ''' regard to letter case, which governs Remove, Item and Add below.
        ''' </summary>
        Private _RSColl As New Collection
        Public Sub Clear()
            _RSColl.Clear()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return _RSColl.Count
            End Get
        End Property

        Public Function Remove(ByVal Name As String) As Boolean
            Try
                _RSColl.Remove(Name)
                Remove = True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Index is 1-based; 0 or a value above Count throws inside and returns False.
        ''' </summary>
        Public Function Remove(ByVal Index As Integer) As Boolean
            Try
                _RSColl.Remove(Index)
                Remove = True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function Add(ByVal RowSet As KsDataRowSetExt1) As Boolean
            Try
                ' Named row sets are keyed by name, while unnamed ones can be reached only by
                ' index. A second row set with the same name in any letter case, or a Nothing
                ' argument, throws inside, so Add returns False and the set is unchanged.
                If Not String.IsNullOrEmpty(RowSet.RowSetName) Then
                    _RSColl.Add(RowSet, RowSet.RowSetName)
                Else
                    _RSColl.Add(RowSet)
                End If
                Add = True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Integer) As KsDataRowSetExt1
            Get
                Try
                    ' An index outside 1 to Count, such as 0, returns Nothing.
                    Return DirectCast(_RSColl.Item(Index), KsDataRowSetExt1)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Name As String) As KsDataRowSetExt1
            Get
                Try
                    ' Contains is checked first, so a missing name returns Nothing without going
                    ' through an exception.
                    If _RSColl.Contains(Name) Then Return DirectCast(_RSColl.Item(Name), KsDataRowSetExt1)
                    Return Nothing
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        Public Function ToDataFile(ByVal FileName As String) As Boolean
            Return ToDataFile(FileName, True)
        End Function

        Public Function ToDataFile(ByVal FilePathName As String, ByVal UseExtended As Boolean) As Boolean
            Dim Strm As FileStream = Nothing
            Try
                ' An empty set returns False before the file is opened, so an existing file is
                ' left untouched.
                If Count < 1 Then Return False
                Dim fi As New FileInfo(FilePathName)
                If fi.Exists Then
                    ' Truncate keeps the existing file but empties it, so no bytes of older,
                    ' longer content remain after the write.
                    Strm = New FileStream(FilePathName, FileMode.Truncate)
                Else
                    ' Missing parent directories are created so a path under a new folder can be
                    ' written.
                    If Not fi.Directory.Exists Then fi.Directory.Create()
                    Strm = New FileStream(FilePathName, FileMode.CreateNew)
                End If
                fi = Nothing
                ' The result is returned only after the Finally block has flushed and closed the
                ' stream.
                Return ToDataStream(Strm, UseExtended)
            Catch ex As Exception
                Return False
            Finally
                ' Each cleanup step has its own Try, so a failure in Flush does not skip Close and
                ' Dispose.
                If Not (Strm Is Nothing) Then
                    Try
                        If Strm.CanWrite Then Strm.Flush()
                    Catch ex As Exception
                    End Try
                    Try
                        Strm.Close()
                    Catch ex As Exception
                    End Try
                    Try
                        Strm.Dispose()
                    Catch ex As Exception
                    End Try
                    Strm = Nothing
                End If
            End Try
        End Function

        Public Function FromDataFile(ByVal FilePathName As String) As Boolean
            Dim Strm As FileStream = Nothing
            Try
                Dim fi As New FileInfo(FilePathName)
                If fi.Exists Then
                    ' Read access with FileShare.Read lets other readers open the file at the same
                    ' time but blocks writers while it is read.
                    Strm = New FileStream(FilePathName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Else
                    Return False
                End If
                fi = Nothing
                Return FromDataStream(Strm)
            Catch ex As Exception
                Return False
            Finally
                If Not (Strm Is Nothing) Then
                    Try
                        Strm.Close()
                    Catch ex As Exception
                    End Try
                    Try
                        Strm.Dispose()
                    Catch ex As Exception
                    End Try
                    Strm = Nothing
                End If
            End Try
        End Function

        Public Function ToDataStream(ByVal Strm As System.IO.Stream) As Boolean
            Return ToDataStream(Strm, True)
        End Function

        Public Function ToDataStream(ByVal Strm As System.IO.Stream, ByVal UseExtended As Boolean) As Boolean
            Try
                If Strm Is Nothing Then Return False
                If Not Strm.CanWrite Then Return False
                If Count < 1 Then Return False
                ' Row sets are written back to back in insertion order, with no count or separator
                ' added here; the first row set that fails stops the write and leaves earlier
                ' output in the stream.
                For Each RowSet As KsDataRowSetExt1 In _RSColl
                    If Not RowSet.ToDataStream(Strm) Then Return False
                Next
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function

        Public Function FromDataStream(ByVal Strm As System.IO.Stream) As Boolean

            Try

                Dim RowsFound As Boolean = False

                Try

                    If Strm Is Nothing Then Return False
                    If Not Strm.CanRead Then Return False
                    ' Clearing before reading means a failed or partial read leaves only the row
                    ' sets read so far, not the previous contents.
                    Clear()

                    Do
                        Dim RowSet As New KsDataRowSetExt1
                        ' The row set whose read returns False is discarded and ends the loop.
                        If RowSet.FromDataStream(Strm) Then
                            RowsFound = True
                            Add(RowSet)
                        Else
                            RowsFound = False
                        End If
                    Loop While RowsFound
                    ' True is returned even when no row set was read, so an empty stream yields
                    ' True with Count 0; only a Nothing or unreadable stream, or an exception,
                    ' gives False.
                    Return True

                Catch ex As Exception
                    Return False
                End Try

            Finally

            End Try

        End Function

    End Class

End Namespace
