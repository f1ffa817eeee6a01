''' <summary>
''' Declares a user with an integer index, credentials, validity, rights, and lock and admin flags.
''' It serializes to and from one data line, with ToDataString returning the line ByRef, and it can
''' be cloned. SetOldDexVals fills it from the values an IKsDexUser carries: ID, name, password, a
''' rights string, and the operator and lock flags.
''' </summary>
Public Interface IKsNetUser

    ' IKsNetUser ist ein Minimal-Interfdace für Module, die nicht DEXLIB involvieren...

    ReadOnly Property UserIDX() As Integer

    ReadOnly Property UserName() As String
    ReadOnly Property UserPwd() As String
    ReadOnly Property CompName() As String
    ReadOnly Property RealName() As String

    Function GetUserKey() As String
    Function UserValidNow() As Boolean
    Function UserHasRight(ByVal RightName As String) As Boolean

    ReadOnly Property UserLocked() As Boolean
    ReadOnly Property UserIsAdm() As Boolean

    Function FromDataString(ByVal DataLine As String) As Boolean
    Function ToDataString(ByRef DataLine As String) As Boolean

    Function GetMyClone() As IKsNetUser

    Function SetOldDexVals(ByVal UserID As String, ByVal UserName As String, _
                           ByVal UserPwd As String, ByVal Rights As String, _
                           ByVal IsOp As Boolean, ByVal IsLock As Boolean) As Boolean

End Interface
