''' <summary>
''' Serializable list of DateFzgPersItem entries with the tolerant indexer and serialization-based
''' MyClone, plus two lookups that search for a person's birthday entry.
''' </summary>
<Serializable()> _
Friend Class DatesList
    Inherits List(Of DateFzgPersItem)
    Friend Overloads ReadOnly Property Item(ByVal Index As Integer) As DateFzgPersItem
        Get
            Try
                Return MyBase.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Friend Overloads Function MyClone() As DatesList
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
    Friend Function PersHasBirthday(ByVal PersID As Integer) As Boolean
        With Me
            Try
                PersHasBirthday = False
                For Each TmpItem In Me
                    ' Uses DateFzgPersItem.IsBirthDay, so a PersID of 0 or below never matches
                    ' even if an entry has TermIDX -1. A Nothing element throws, and the catch
                    ' reports False.
                    If TmpItem.PersID = PersID And TmpItem.IsBirthDay Then
                        PersHasBirthday = True
                        Exit For
                    End If
                Next
            Catch ex As Exception
                PersHasBirthday = False
            End Try
        End With
    End Function
    ''' <summary>
    ''' Same test as PersHasBirthday, but returns the first matching entry itself in list order, or
    ''' Nothing when none matches or the scan throws.
    ''' </summary>
    Friend Function GetBirthday(ByVal PersID As Integer) As DateFzgPersItem
        With Me
            Try
                GetBirthday = Nothing
                For Each TmpItem In Me
                    If TmpItem.PersID = PersID And TmpItem.IsBirthDay Then
                        GetBirthday = TmpItem
                        Exit For
                    End If
                Next
            Catch ex As Exception
                GetBirthday = Nothing
            End Try
        End With
    End Function
End Class
