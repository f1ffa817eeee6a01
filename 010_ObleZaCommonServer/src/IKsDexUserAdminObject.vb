Imports System.Collections.Generic

''' <summary>
''' Extends the read-only user source with editing, deleting and writing the whole user set.
''' </summary>
Public Interface IKsDexUserAdminObject

    Inherits IKsDexUserReaderObject

    WriteOnly Property UserAdminObjName() As String

    ' ReadSpeciaslUser() reads one special User form the DB
    '
    Function ReadSpecialUser(ByVal UserID As String) As IKsDexUserAdmin

    ' EditUser() writes (String.Empty at Pwd str is irrelevant for Edit..) the User back to DB
    ' In fact the DB is rewritten form scratch, because the User-DB is not managed by a DB System but simply a flat XML File.
    Function EditUser(ByVal User As IKsDexUser) As Boolean

    ' DeleteUser() deletes the User from DB
    '
    Function DeleteUser(ByVal UserID As String) As Boolean

    ' WriteUserData() pretty much does the same as EditUser()
    '
    Function WriteUserData(ByVal UserData As Dictionary(Of String, IKsDexUserAdmin)) As Boolean

    ' EditUser(), DeleteUser() and WriteUserData() also set the LastSaveTime()
    ' User sollten vor Aufruf auf die gewünschten Werte gesetzt werden...
    ' 
    ReadOnly Property UserData() As Dictionary(Of String, IKsDexUserAdmin)

    ' Create a default User Object.
    '
    Function CreateNewUser() As IKsDexUser
    ''' <summary>
    ''' Returns a default user to fill in before EditUser or WriteUserData.
    ''' </summary>
    Function CreateNewUserAdmin() As IKsDexUserAdmin

End Interface
