' Contract for stream-serialisable items that also carry a string key, ItemKey, beside their data.
Imports System.IO

Namespace BinData
Public Interface IKsDistDataItem

    Function GetBytes(ByRef Stream As Stream) As Boolean
    Function FromBytes(ByRef Stream As Stream) As Boolean

    Property ItemKey() As String

End Interface
End Namespace
