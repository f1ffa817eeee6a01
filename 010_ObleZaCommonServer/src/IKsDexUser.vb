''' <summary>
''' Declares a read-only user view with a rights check and cloning. It is also serialized through
''' the inherited transfer-string contract.
''' </summary>
Public Interface IKsDexUser

    Inherits IKsDexCommDataInterf

    ReadOnly Property UserID() As String
    ReadOnly Property UserName() As String
    ReadOnly Property IsOp() As Boolean
    ReadOnly Property IsLocked() As Boolean
    ReadOnly Property UserPwd() As String
    WriteOnly Property NextTransfStrWithPwd() As Boolean

    Function HasRight(ByVal Right As String) As Boolean

    Function MyClone() As IKsDexUser

End Interface
