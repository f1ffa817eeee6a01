Imports System.Reflection

Public Interface IKsDexUserReaderObject

    ''' <summary>
    ''' ReadUserData reads from the source named here, so set it first.
    ''' </summary>
    Property UserDataSource() As String

    ' ReadUserData() explicitely reads the Userdata from the (from UserDataSource()) referenced DB and returns true on success
    '
    Function ReadUserData() As Boolean
    ReadOnly Property UserData() As Dictionary(Of String, IKsDexUser)

    ' These three Properties together are all information needed to create an Instanz of the IKsDexUserReaderObject
    '
    WriteOnly Property UserObjAsm() As Assembly
    WriteOnly Property UserObjAsmFile() As String
    WriteOnly Property UserObjName() As String

End Interface
