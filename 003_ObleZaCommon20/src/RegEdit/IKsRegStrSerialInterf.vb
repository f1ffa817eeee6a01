' String serialisation with explicit disposal: ToDataString comes either as a plain result or as a
' Boolean with a ByRef result, and three flags report disposal state.
Imports System
Namespace RegEdit
Public Interface IKsRegStrSerialInterf

    Function ToDataString() As String
    Function ToDataString(ByRef Result As String) As Boolean
    Function FromDataString(ByVal Data As String) As Boolean

    Sub DisposeMe()
    ReadOnly Property IsDisposed() As Boolean
    ReadOnly Property IsDisposing As Boolean
    ReadOnly Property DoDisposing() As Boolean

End Interface
End Namespace
