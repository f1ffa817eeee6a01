' Serializable list of QuavitoBlAddData entries, each covering a Von to Bis range. Its date
' lookups find the first entry whose range contains a given date. It also has the same tolerant
' indexer and serialization-based MyClone copy as the other list classes.
Imports Weltenor.Common.DataAcc.DataTransportClasses.BruttoLohn
<Serializable()> _
Friend Class BLhnInitItemList
    Inherits List(Of QuavitoBlAddData)
    Friend Overloads ReadOnly Property Item(ByVal Index As Integer) As QuavitoBlAddData
        Get
            Try
                Return MyBase.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Friend Function HasItemToDate(Datum As Date) As Boolean
        Try
            HasItemToDate = False
            For Each TmpItem In Me
                ' Both bounds are inclusive and the time of day counts: if Bis holds midnight, a
                ' Datum later that same day lies past Bis and does not match.
                If Datum >= TmpItem.Von And Datum <= TmpItem.Bis Then
                    HasItemToDate = True
                    Exit For
                End If
            Next
        Catch ex As Exception
            HasItemToDate = False
        End Try
    End Function
    Friend Function GetItemOffDate(Datum As Date) As QuavitoBlAddData
        Try
            GetItemOffDate = Nothing
            ' Overlapping ranges are not resolved, so the entry earliest in list order wins.
            ' Nothing comes back when no range contains Datum, or when a Nothing element makes the
            ' scan throw.
            Dim TmpFoundItem As QuavitoBlAddData = Nothing
            For Each TmpItem In Me
                If Datum >= TmpItem.Von And Datum <= TmpItem.Bis Then
                    TmpFoundItem = TmpItem
                    Exit For
                End If
            Next
            GetItemOffDate = TmpFoundItem
        Catch ex As Exception
            GetItemOffDate = Nothing
        End Try
    End Function
    Friend Overloads Function MyClone() As BLhnInitItemList
        Try
            Dim BinFO As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            Dim MemStm As New System.IO.MemoryStream
            BinFO.Serialize(MemStm, Me)
            MemStm.Position = 0
            Return BinFO.Deserialize(MemStm)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
