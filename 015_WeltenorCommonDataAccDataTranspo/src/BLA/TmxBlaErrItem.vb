' Holds error and warning entries for a business-logic result. TmxBlaErrItem stores one number,
' message, source and warning flag. TmxBlaErrList collects items and reports whether it holds any
' real error or any warning. The constructors assign through the properties, so messages and
' sources passed to them are trimmed exactly as later assignments are.
Option Strict On
Option Explicit On
Option Infer Off

Namespace BLA


  Public Class TmxBlaErrItem

    Private Const cNmeErrNr As String = "ErrNr"
    Private Const cNmeErrMsg As String = "ErrMsg"
    Private Const cNmeErrSrc As String = "ErrSrc"
    Private Const cNmeIsWarn As String = "IsWarn"

    Private _ErrNr As Integer
    Private _ErrMsg As String = String.Empty
    Private _ErrSrc As String = String.Empty
    Private _IsWarn As Boolean = False


    Public Sub New()

    End Sub

    Public Sub New(ByVal xErrNr As Integer)
      ErrNr = xErrNr
    End Sub

    Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String)
      ErrNr = xErrNr
      ErrMsg = xErrMsg
    End Sub

    Public Sub New(ByVal xErrNr As Integer, ByVal xErrMsg As String, ByVal xErrSrc As String)
      ErrNr = xErrNr
      ErrMsg = xErrMsg
      ErrSource = xErrSrc
    End Sub

    ''' <summary>
    ''' Overloads that start with a Boolean set IsWarning first. The others leave it False, so an
    ''' item counts as an error unless it is built as a warning.
    ''' </summary>
    Public Sub New(ByVal xWarn As Boolean, ByVal xErrNr As Integer)
      IsWarning = xWarn
      ErrNr = xErrNr
    End Sub

    Public Sub New(ByVal xWarn As Boolean, ByVal xErrNr As Integer, ByVal xErrMsg As String)
      IsWarning = xWarn
      ErrNr = xErrNr
      ErrMsg = xErrMsg
    End Sub

    Public Sub New(ByVal xWarn As Boolean, ByVal xErrNr As Integer, ByVal xErrMsg As String, ByVal xErrSrc As String)
      IsWarning = xWarn
      ErrNr = xErrNr
      ErrMsg = xErrMsg
      ErrSource = xErrSrc
    End Sub

#Region "Getter / Setter"

    Public Property ErrNr() As Integer
      Get
        Return _ErrNr
      End Get
      Set(ByVal Value As Integer)
        _ErrNr = Value
      End Set
    End Property

    Public Property ErrMsg() As String
      Get
        Return _ErrMsg
      End Get
      Set(ByVal Value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string, so Trim cannot
        ' throw. For example, "  Timeout " is stored as "Timeout".
        _ErrMsg = (String.Empty & Value).Trim()
      End Set
    End Property

    Public Property ErrSource() As String
      Get
        Return _ErrSrc
      End Get
      Set(ByVal Value As String)
        _ErrSrc = (String.Empty & Value).Trim()
      End Set
    End Property

#End Region

#Region "Publics"

    Public Property IsWarning As Boolean
      Get
        Return _IsWarn
      End Get
      Set(ByVal value As Boolean)
        _IsWarn = value
      End Set
    End Property

#End Region


  End Class '// TmxBlaErrItem


  ''' <summary>
  ''' A plain generic list with two queries added. Items keep their insertion order and duplicates
  ''' are allowed.
  ''' </summary>
  Public Class TmxBlaErrList : Inherits Generic.List(Of TmxBlaErrItem)


    Public Function HasErrors() As Boolean
      Dim _ret As Boolean = False
      '
      If (Me.Count > 0) Then
        '
        For Each _e As TmxBlaErrItem In Me
          ' A warning never counts as an error, and ErrNr 0 means no error. An item (False, 0) or
          ' (True, 5) leaves the result False, while (False, 5) makes it True. The loop stops at
          ' the first match, and an empty list returns False.
          If ((_e.ErrNr <> 0) And (_e.IsWarning = False)) Then
            _ret = True
            Exit For
          End If
        Next
        '
      End If
      '
      Return _ret
    End Function
    '
    Public Function HasWarnings() As Boolean
      Dim _ret As Boolean = False
      '
      If (Me.Count > 0) Then
        '
        For Each _e As TmxBlaErrItem In Me
          ' Only the flag is checked, so a warning with ErrNr 0 still counts.
          If (_e.IsWarning = True) Then
            _ret = True
            Exit For
          End If
        Next
        '
      End If
      '
      Return _ret
    End Function

  End Class '// TmxBlaErrList

End Namespace
