''' <summary>
''' Declares turning an object into a transfer string and back.
''' </summary>
Public Interface IKsDexCommDataInterf

    Function ToTransferString() As String
    Function FromTransferString(ByVal Data As String) As Boolean

    ReadOnly Property DexDataType() As String

End Interface
