' Keeps an ordered collection of KsDataRowSet objects, keyed by RowSetName when one is set, and
' saves or loads them as one sequence in a file or stream. Saving goes through the row sets in
' insertion order and has each one write itself with its own ToDataStream. Loading clears the
' collection, then keeps reading new row sets until one fails to read. The file methods open a
' FileStream, pass it to the stream methods and close it afterwards. Failures come back as False
' or Nothing instead of exceptions.
Imports System.IO
Namespace Data
Public Class KsMultiRowSetHandler
    ''' <summary>
    ''' A VB Collection, so positions start at 1 and string keys ignore case.
    ''' </summary>
    Private _RSColl As New Collection

    Public Sub Clear()
        _RSColl.Clear()
    End Sub

    Public ReadOnly Property Count As Integer
        Get
            Return _RSColl.Count
        End Get
    End Property

    ''' <summary>
    ''' Index starts at 1; a position out of range makes the Collection throw, and the Catch turns
    ''' that into Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Integer) As KsDataRowSet
        Get
            Try
                Return _RSColl.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Name As String) As KsDataRowSet
        Get
            Try
                If _RSColl.Contains(Name) Then
                    Return _RSColl.Item(Name)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns False when no row set has this key.
    ''' </summary>
    Public Function Remove(ByVal Name As String) As Boolean
        Try
            _RSColl.Remove(Name)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function Remove(ByVal Index As Integer) As Boolean
        Try
            _RSColl.Remove(Index)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' A null RowSet, or a name already used as a key, throws inside the Try, so the row set is not
    ''' added and the result is False.
    ''' </summary>
    Public Function Add(ByVal RowSet As KsDataRowSet) As Boolean
        Try
            If Not String.IsNullOrEmpty(RowSet.RowSetName) Then
                _RSColl.Add(RowSet, RowSet.RowSetName)
            Else
                ' A row set without a name can only be reached by position.
                _RSColl.Add(RowSet)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    Public Function ToDataFile(ByVal FileName As String) As Boolean
        Return ToDataFile(FileName, True)
    End Function
    Public Function ToDataFile(ByVal FilePathName As String, ByVal UseExtended As Boolean) As Boolean
        Dim Strm As FileStream = Nothing
        Try
            Dim IsSuccess As Boolean = False
            ' Checked before the file is opened, so an empty collection leaves any existing file
            ' untouched.
            If Count < 1 Then Return False
            Dim fi As FileInfo = New FileInfo(FilePathName)
            If fi.Exists Then
                ' Truncate empties the old file first, so a shorter write leaves none of the old
                ' bytes at the end.
                Strm = New FileStream(FilePathName, FileMode.Truncate)
            Else
                ' Creates any missing folders so that CreateNew does not fail.
                If Not fi.Directory.Exists Then fi.Directory.Create()
                Strm = New FileStream(FilePathName, FileMode.CreateNew)
            End If
            fi = Nothing
            ' The result is taken before the Finally block flushes and closes the stream.
            Return ToDataStream(Strm, UseExtended)
        Catch ex As Exception
            Return False
        Finally
            If Strm IsNot Nothing Then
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
            Dim IsSuccess As Boolean = False
            Dim fi As FileInfo = New FileInfo(FilePathName)
            If fi.Exists Then
                ' Read-only access with shared reading lets other readers keep the file open.
                Strm = New FileStream(FilePathName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Else
                Return False
            End If
            fi = Nothing
            Return FromDataStream(Strm)
        Catch ex As Exception
            Return False
        Finally
            If Strm IsNot Nothing Then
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

    Public Function ToDataStream(ByVal Strm As Stream) As Boolean
        Return ToDataStream(Strm, True)
    End Function
    Public Function ToDataStream(ByVal Strm As Stream, ByVal UseExtended As Boolean) As Boolean
        Try
            Dim IsSuccess As Boolean = False
            If Strm Is Nothing Then Return False
            If Not Strm.CanWrite Then Return False
            If Count < 1 Then Return False
            ' Stops at the first row set that fails; anything already written stays in the stream.
            For Each tmpRowSet As KsDataRowSet In _RSColl
                If Not tmpRowSet.ToDataStream(Strm, UseExtended) Then Return False
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function FromDataStream(ByVal Strm As Stream) As Boolean
        Try
            Dim IsSuccess As Boolean = False
            If Strm Is Nothing Then Return False
            If Not Strm.CanRead Then Return False
            ' Existing row sets are discarded even if nothing valid follows in the stream.
            Clear()
            Do
                Dim tmpRowSet As New KsDataRowSet
                If tmpRowSet.FromDataStream(Strm) Then
                    IsSuccess = True
                    ' Add's result is not checked, so a row set whose name is already a key is not
                    ' kept, and reading goes on.
                    Add(tmpRowSet)
                Else
                    IsSuccess = False
                End If
            Loop While IsSuccess
            ' True even when no row set could be read.
            Return True
        Catch ex As Exception
            Return False
        Finally
        End Try
    End Function

End Class
End Namespace
