' Holds one error as number, message and source, and converts it to and from one pipe-separated
' string. The number is written as plain text and both texts as Base64 of their UTF-8 bytes.
' Base64 contains no "|", so pipes inside a message cannot add parts. Instances come from parts,
' from such a string, or from a task info's error fields.
Imports System
Imports System.Text
Imports System.Convert


Namespace DEX2

  Public Class KsDx2ErrorInfo

    Private _ErrNr As Integer
    Private _ErrMsg As String = String.Empty
    Private _ErrSrc As String = String.Empty

#Region " Konstruktoren "

    Public Sub New()
    End Sub

    Public Sub New(ByVal DataString As String)
      Me.FromDataString(DataString)
    End Sub

    Public Sub New(ByVal xErrNr As Integer)
      Me.ErrNr = xErrNr
    End Sub

    Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String)
      Me.ErrNr = xErrNr
      Me.ErrMsg = xErrMsg
    End Sub

    Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String, ByVal xErrSrc As String)
      Me.ErrNr = xErrNr
      Me.ErrMsg = xErrMsg
      Me.ErrSource = xErrSrc
    End Sub

    Public Sub New(ByVal TskInfo As KsDx2TaskInfo)
      ' The error is copied only when the task is flagged and its code is not 0; otherwise ErrNr
      ' stays 0 and both texts stay empty.
      If TskInfo.TaskHasError And Not TskInfo.TaskErrCode = 0 Then
        Me.ErrNr = TskInfo.TaskErrCode
        Me.ErrMsg = TskInfo.TaskErrMsg
      End If
    End Sub

#End Region

    Public ReadOnly Property Dx2DataType() As String
      Get
        Return "ErrorInfo"
      End Get
    End Property

    Public Property ErrNr() As Integer
      Get
        Return _ErrNr
      End Get
      Set(ByVal value As Integer)
        _ErrNr = value
      End Set
    End Property

    Public Property ErrMsg() As String
      Get
        Return _ErrMsg
      End Get
      Set(ByVal value As String)
        ' Prefixing String.Empty turns Nothing into "" before Trim, so the field is never Nothing
        ' and loses outer whitespace.
        _ErrMsg = (String.Empty + value).Trim
      End Set
    End Property

    Public Property ErrSource() As String
      Get
        Return _ErrSrc
      End Get
      Set(ByVal value As String)
        _ErrSrc = (String.Empty + value).Trim
      End Set
    End Property

    Public Function ToDataString(ByRef Result As String) As Boolean
      Try
        ' Example: ErrNr 5, message "ab" and source "" give "5|YWI=|".
        Result = _
        _ErrNr.ToString & "|" & _
        System.Convert.ToBase64String( _
          New System.Text.UTF8Encoding().GetBytes( _
          _ErrMsg)) & "|" & _
        ToBase64String( _
          New UTF8Encoding().GetBytes( _
          _ErrSrc))
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

    Public Function FromDataString(ByVal Data As String) As Boolean
      Try
        ' Fewer than three parts throws and returns False, keeping the fields already assigned;
        ' extra parts are ignored. For "5|YWI=|" the empty third part decodes to "".
        Dim ItemArr As String() = Data.Split("|".ToCharArray)
        ErrNr = Integer.Parse(ItemArr(0))
        ErrMsg = New UTF8Encoding().GetString(FromBase64String(ItemArr(1)))
        ErrSource = New UTF8Encoding().GetString(FromBase64String(ItemArr(2)))
        Return True
      Catch ex As Exception
        Return False
      End Try
    End Function

  End Class

End Namespace
