' Serializable list of QuavitoBlItemType whose Item indexer returns Nothing for an out-of-range
' index instead of throwing. MyClone returns an independent copy by binary-serializing the list
' into memory and deserializing it, or Nothing on any failure.
Imports Weltenor.Common.DataAcc.DataTransportClasses.BruttoLohn
<Serializable()> _
Friend Class BLhnDtaTypeList
    Inherits List(Of QuavitoBlItemType)
    Friend Overloads ReadOnly Property Item(ByVal Index As Integer) As QuavitoBlItemType
        Get
            Try
                Return MyBase.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    Friend Overloads Function MyClone() As BLhnDtaTypeList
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
