' Carries extra user data text through an event, together with a DialogResult and an integer
' return code that handlers can set.
Imports System.Windows.Forms

Public Class KsSvrHandleAddUserDataEventArgs

    Inherits EventArgs

    Private _Data As String

    Public Sub New(ByVal AddData As String)
        ' Concatenating onto String.Empty turns a Nothing argument into an empty string. The
        ' setter does the same, so AddUserData never returns Nothing.
        _Data = String.Empty & AddData
    End Sub

    Public Property AddUserData() As String
        Get
            AddUserData = _Data
        End Get
        Set(ByVal Val As String)
            _Data = String.Empty & Val
        End Set
    End Property

    Private _Result As DialogResult
    Public Property Result() As DialogResult
        Get
            Result = _Result
        End Get
        Set(ByVal Value As DialogResult)
            _Result = Value
        End Set
    End Property

    Private _RetCode As Integer
    Public Property [ReturnCode]() As Integer
        Get
            [ReturnCode] = _RetCode
        End Get
        Set(ByVal Value As Integer)
            _RetCode = Value
        End Set
    End Property

End Class
