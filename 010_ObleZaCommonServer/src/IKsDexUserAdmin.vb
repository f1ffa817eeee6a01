''' <summary>
''' Writable view of IKsDexUser. Its MyClone shadows the base one, so a call through IKsDexUser
''' returns only IKsDexUser.
''' </summary>
Public Interface IKsDexUserAdmin

    Inherits IKsDexUser

    Property IsOperator() As Boolean
    Property IsLocked() As Boolean
    Property UserPwd() As String
    Property UserID() As String
    Property UserName() As String

    ' AddRight() adds the Right to the Users RightList if it is not set already.
    ' The Function returns true if the right was added or false (if it already existed..)
    '
    Function AddRight(ByVal Right As String) As Boolean
    Function RemoveRight(ByVal Right As String) As Boolean

    ''' <summary>
    ''' Holds all of the user's rights as one string.
    ''' </summary>
    Property RightList() As String

    Property AdditionalData() As String

    ' Um an eien Expemplar mit UserAdmin() -Befugnis für das übliche WebInterface gehen zu können nochmal eine Interface-Darstellung
    '
    Function MyClone() As IKsDexUserAdmin

End Interface
