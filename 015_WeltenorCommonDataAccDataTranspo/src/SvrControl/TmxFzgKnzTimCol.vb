' Keeps a list of TmxFzgKnzTim records together with a reference date, and moves them to and from
' text either in memory or in a UTF-8 file. Both forms share one layout: a first line of "$$" plus
' the date's ToBinary value, then one Base64 line per record as produced by the record's own
' ToString. Reading appends to whatever the list already holds. FindByTim does a binary search
' with ColSorter in TimID mode, so the list must be sorted with that comparer first.
Imports Weltenor.Common.DataAcc.DataTransportClasses.SvrControl
Imports System.IO
Imports System.Text
Imports System.Runtime.CompilerServices

Namespace SvrControl
    Public Class TmxFzgKnzTimCol
        Inherits System.Collections.ArrayList

#Region "Class Consts"

#End Region

#Region "Class members"

        ''' <summary>
        ''' Set to the local time when the collection is created. Only a "$$" line read from text or
        ''' a file replaces it.
        ''' </summary>
        Private _ActDate As Date = Now

#End Region

#Region "Class properties"

        Public Property ActualDate() As Date
            Get
                Return _ActDate
            End Get
            Set(ByVal value As Date)
                _ActDate = value
            End Set
        End Property

#End Region

#Region "Class methods"

        Public Overrides Function ToString() As String
            Try
                Dim DataStr As New StringBuilder

                ' The "$$" prefix marks the date line. Record lines are Base64, so they never
                ' start with "$".
                DataStr.AppendLine("$$" & _ActDate.ToBinary.ToString)
                For Each Item As TmxFzgKnzTim In Me
                    DataStr.AppendLine(Item.ToString)
                Next

                Return DataStr.ToString

            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Adds the records found in DataStr to the existing items without clearing them first. A
        ''' record line that fails to parse is skipped, but a malformed "$$" line throws, so the
        ''' method returns False and the records read so far stay in the list.
        ''' </summary>
        Public Function FromString(ByVal DataStr As String) As Boolean
            Try
                Dim SR As New StringReader(DataStr)
                Dim Line As String = Nothing

                ' ReadLine returns Nothing at the end of the text. The loop then makes one final
                ' pass that the empty check ignores, and blank lines are skipped the same way.
                Do
                    Line = SR.ReadLine
                    If (Not String.IsNullOrEmpty(Line)) Then
                        If (Not Line.StartsWith("$$")) Then
                            Dim DataSet As New TmxFzgKnzTim

                            If DataSet.FromString(Line) Then Me.Add(DataSet)
                        Else
                            _ActDate = Date.FromBinary(Long.Parse(Line.Substring(2, Line.Length - 2)))
                        End If
                    End If

                Loop While (Not Line Is Nothing)

                Return True

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Synchronized locks on this instance for the whole call, so ToDataFile and FromDataFile
        ''' never overlap on one collection. Other ArrayList members do not take this lock.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function ToDataFile(ByVal FilePathName As String) As Boolean
            Dim FS As FileStream = Nothing
            Dim SW As StreamWriter = Nothing

            Try
                ToDataFile = True
                ' FileMode.Create replaces any existing file, and New UTF8Encoding writes no byte
                ' order mark.
                FS = New FileStream(FilePathName, FileMode.Create)
                SW = New StreamWriter(FS, New UTF8Encoding)
                SW.WriteLine("$$" & _ActDate.ToBinary.ToString)
                For Each Item As TmxFzgKnzTim In Me
                    SW.WriteLine(Item.ToString)
                Next

            Catch ex As Exception
                ToDataFile = False
            Finally
                ' If opening the file failed, SW is Nothing and Flush throws, so this Catch only
                ' sets the result to False again. A failure while flushing the buffered text also
                ' returns False, even though the write loop finished.
                Try
                    SW.Flush()
                    SW.Close()
                    SW.Dispose()
                Catch ex As Exception
                    ToDataFile = False
                Finally
                    ' FS is closed separately because the writer's Close may not have run. Errors
                    ' here are ignored and do not change the result.
                    Try
                        FS.Flush()
                        FS.Close()
                        FS.Dispose()
                    Catch ex As Exception
                    End Try
                End Try
            End Try

        End Function

        ''' <summary>
        ''' Appends the file's records the same way FromString does. A missing file returns False
        ''' before anything is opened; the Finally blocks still run and skip the reader and stream
        ''' that are still Nothing.
        ''' </summary>
        <MethodImpl(MethodImplOptions.Synchronized)>
        Public Function FromDataFile(ByVal FilePathName As String) As Boolean
            Dim FS As FileStream = Nothing
            Dim SR As StreamReader = Nothing

            Try
                FromDataFile = True
                If (New FileInfo(FilePathName)).Exists = False Then
                    FromDataFile = False
                    Exit Function
                End If

                ' FileShare.Read lets other readers open the file at the same time but keeps
                ' writers out while it is being read.
                FS = New FileStream(FilePathName, FileMode.Open, FileAccess.Read, FileShare.Read)
                SR = New StreamReader(FS, New UTF8Encoding)
                Dim Line As String = Nothing

                Do
                    Line = SR.ReadLine
                    If (Not String.IsNullOrEmpty(Line)) Then
                        If (Not Line.StartsWith("$$")) Then
                            Dim DataSet As New TmxFzgKnzTim

                            If DataSet.FromString(Line) Then Me.Add(DataSet)
                        Else
                            _ActDate = Date.FromBinary(Long.Parse(Line.Substring(2, Line.Length - 2)))
                        End If
                    End If

                Loop While (Not Line Is Nothing)

            Catch ex As Exception
                FromDataFile = False
            Finally
                Try
                    If (Not SR Is Nothing) Then
                        SR.Close()
                        SR.Dispose()
                    End If

                Catch ex As Exception
                Finally
                    Try
                        If (Not FS Is Nothing) Then
                            FS.Close()
                            FS.Dispose()
                        End If

                    Catch ex As Exception
                    End Try
                End Try
            End Try

        End Function

        ''' <summary>
        ''' Returns the record whose TimTpID (ignoring case) and TimTpIDNr match TimKey, or Nothing
        ''' if there is no match. The result of FromTimKey is not checked, so an unreadable key
        ''' searches with whatever values the probe record holds.
        ''' </summary>
        Public Function FindByTim(ByVal TimKey As String) As TmxFzgKnzTim
            Try
                Dim CompObj As New TmxFzgKnzTim
                CompObj.FromTimKey(TimKey)

                ' BinarySearch needs the list sorted ascending by ColSorter(ColSortModes.TimID);
                ' on an unsorted list it may miss a record that is present. A miss returns a
                ' negative number, which gives Nothing here, and when there are duplicates any one
                ' match may be returned.
                Dim Index As Integer = Me.BinarySearch(CompObj, New ColSorter(ColSortModes.TimID))
                If Index > -1 Then
                    Return CType(Me(Index), TmxFzgKnzTim)
                Else
                    Return Nothing
                End If

            Catch ex As Exception
                Return Nothing
            End Try
        End Function

#End Region

#Region "Sorter Stuff"

        Public Enum ColSortModes
            NoSort
            VehicleLicence
            VehicleFrom
            VehicleUpTo
            TimID
            TimSerialNr
            TimFrom
            TimUpTo
            KonzNr
            KonzID
            KonzFrom
            KonzUpTo
        End Enum

        ''' <summary>
        ''' The default is ascending order of the normalized FzgKennz for country "de". Descending
        ''' order multiplies every comparison by -1.
        ''' </summary>
        Public Class ColSorter
            Implements System.Collections.IComparer

            Private _SortMode As ColSortModes = ColSortModes.VehicleLicence
            Private _SortUp As Integer = 1
            Private _Country As String = "de"

            Public Sub New()
            End Sub

            Public Sub New(ByVal SortMode As ColSortModes)
                _SortMode = SortMode
            End Sub

            Public Sub New(ByVal SortMode As ColSortModes, ByVal SortAsc As Boolean)
                _SortMode = SortMode
                If SortAsc Then _SortUp = 1 Else _SortUp = -1
            End Sub

            Public Sub New(ByVal SortMode As ColSortModes, ByVal SortAsc As Boolean, ByVal Country As String)
                _SortMode = SortMode
                If SortAsc Then _SortUp = 1 Else _SortUp = -1
                _Country = (String.Empty + Country).Trim
            End Sub

            Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
                If (x Is Nothing) Then
                    If (y Is Nothing) Then
                        ' If x is null and y is null, they're equal.
                        Return 0
                    Else
                        ' If x is null and y is not null, y is greater.
                        Return -1
                    End If
                Else
                    ' If x is not null...
                    '
                    If (y Is Nothing) Then
                        ' ...and y is null, x is greater.
                        Return 1
                    Else
                        ' ...and y is not null, compare the
                        ' two records by the selected sort mode.
                        '
                        Dim CompObjX As TmxFzgKnzTim = CType(x, TmxFzgKnzTim)
                        ' Items that are not TmxFzgKnzTim make CType throw, which reaches the
                        ' caller of Sort, or the Catch in FindByTim.
                        Dim CompObjY As TmxFzgKnzTim = CType(y, TmxFzgKnzTim)

                        Dim Rslt As Integer = 0
                        Select Case _SortMode
                            Case ColSortModes.KonzFrom
                                Rslt = CompObjX.KonzVon.CompareTo(CompObjY.KonzVon)
                            Case ColSortModes.KonzID
                                Rslt = CompObjX.KonzID.CompareTo(CompObjY.KonzID)
                            Case ColSortModes.KonzNr
                                Rslt = CompObjX.KonzNr.CompareTo(CompObjY.KonzNr)
                            Case ColSortModes.KonzUpTo
                                Rslt = CompObjX.KonzBis.CompareTo(CompObjY.KonzBis)

                            ' NoSort makes every pair of items equal. Because ArrayList.Sort is
                            ' not stable, the previous order is not guaranteed to survive.
                            Case ColSortModes.NoSort
                                Rslt = 0

                            Case ColSortModes.TimFrom
                                Rslt = CompObjX.TimVon.CompareTo(CompObjY.TimVon)
                            Case ColSortModes.TimID
                                ' Padding the number to ten digits makes string order match
                                ' numeric order, so "AB0000000009" sorts before "AB0000000010".
                                ' Upper-casing makes the ID part case-insensitive.
                                Dim KeyX As String = ((CompObjX.TimTpID.ToUpper) & (CompObjX.TimTpIDNr.ToString("0000000000")))
                                Dim KeyY As String = ((CompObjY.TimTpID.ToUpper) & (CompObjY.TimTpIDNr.ToString("0000000000")))
                                Rslt = KeyX.CompareTo(KeyY)
                            Case ColSortModes.TimSerialNr
                                Rslt = CompObjX.TimSerialNr.CompareTo(CompObjY.TimSerialNr)
                            Case ColSortModes.TimUpTo
                                Rslt = CompObjX.TimBis.CompareTo(CompObjY.TimBis)

                            Case ColSortModes.VehicleFrom
                                Rslt = CompObjX.FzgVon.CompareTo(CompObjY.FzgVon)
                            Case ColSortModes.VehicleLicence
                                ' Plates are compared in normalized form, so "b-ab 123" and "B -
                                ' AB 123" count as equal.
                                Rslt = CompObjX.GetKennzFormat(_Country).CompareTo(CompObjY.GetKennzFormat(_Country))
                            Case ColSortModes.VehicleUpTo
                                Rslt = CompObjX.FzgBis.CompareTo(CompObjY.FzgBis)
                        End Select

                        ' Every mode's result is flipped by _SortUp; for example, a TimID result
                        ' of -1 becomes 1 for a descending sorter.
                        Return (Rslt * _SortUp)
                    End If
                End If

            End Function

        End Class

#End Region

    End Class
End Namespace
