' Carries the progress and status of one task and converts it to and from a single "|"-separated
' line. The boolean flags are kept as "0"/"1" strings so they can go straight into that line. The
' ready, abort-request and aborted flags are one-way through their setters, while the error flag
' can be switched freely. The line constructor throws when FromDataString fails, and
' KsDx2TaskInfoColl.Add(String) catches that to reject a bad line.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Text
Namespace DEX2
Public Class KsDx2TaskInfo

#Region "Members"
  Private Const cSEP As String = "|"
  Private _TaskID As String = String.Empty
  Private _UserID As String = String.Empty
  Private _TaskCrnt As Integer
  Private _TaskMax As Integer
  Private _IsReady As String = "0"
  Private _HasError As String = "0"
  Private _Aborted As String = "0"
  Private _AbortTask As String = "0"
  Private _ErrCde As Integer = 0
  Private _ErrMsg As String = String.Empty
#End Region

#Region "Constructors"
  ''' <summary>
  ''' Supports serialization. Don't use
  ''' </summary>
  Sub New()
    'Nothing
  End Sub

  Sub New(ByVal xLineData As String)
    If Not Me.FromDataString(xLineData) Then
      Throw New ApplicationException("Can't decode taskdata")
    End If
  End Sub

  Sub New(ByVal xTask As String, ByVal xCrnt As Integer, ByVal xMax As Integer)
    Me.TaskID = xTask : Me.TaskCurrent = xCrnt : Me.TaskMax = xMax
  End Sub

  Sub New(ByVal xTask As String, ByVal xCrnt As Integer, ByVal xMax As Integer, ByVal IsReady As Boolean, ByVal HasError As Boolean)
    Me.TaskID = xTask : Me.TaskCurrent = xCrnt : Me.TaskMax = xMax : Me.TaskIsReady = IsReady : Me.TaskHasError = HasError
  End Sub

  Sub New(ByVal xTask As String, ByVal xUsrID As String, ByVal xCrnt As Integer, ByVal xMax As Integer)
    Me.TaskID = xTask : Me.UserID = xUsrID : Me.TaskCurrent = xCrnt : Me.TaskMax = xMax
  End Sub

  Sub New(ByVal xTask As String, ByVal xUsrID As String, ByVal xCrnt As Integer, ByVal xMax As Integer, ByVal IsReady As Boolean, ByVal HasError As Boolean)
    Me.TaskID = xTask : Me.UserID = xUsrID : Me.TaskCurrent = xCrnt : Me.TaskMax = xMax : Me.TaskIsReady = IsReady : Me.TaskHasError = HasError
  End Sub
#End Region

#Region "Properties"
  Public ReadOnly Property Dx2Datatype As String
    Get
      Return "Dx2TaskInfo"
    End Get
  End Property
  Public Property [TaskID] As String
    Get
      Return _TaskID
    End Get
    Set(ByVal value As String)
      _TaskID = ("" & value).Trim
    End Set
  End Property
  Public Property [UserID] As String
    Get
      Return _UserID
    End Get
    Set(ByVal value As String)
      _UserID = ("" & value).Trim
    End Set
  End Property
  Public Property [TaskCurrent] As Integer
    Get
      Return _TaskCrnt
    End Get
    Set(ByVal value As Integer)
      _TaskCrnt = value
    End Set
  End Property

  Public Property [TaskMax] As Integer
    Get
      Return _TaskMax
    End Get
    Set(ByVal value As Integer)
      _TaskMax = value
    End Set
  End Property

  Public Property [TaskIsReady] As Boolean
    Get
      Return _IsReady.Equals("1")
    End Get
    Set(ByVal value As Boolean)
      ' Ready is one-way: once it is "1", a False assignment is ignored, so a finished task cannot
      ' be reported as unfinished again.
      If _IsReady.Equals("1") Then
        Return
      ElseIf value Then
        _IsReady = "1"
      Else
        _IsReady = "0"
      End If
    End Set
  End Property

  Public Property [TaskHasError] As Boolean
    Get
      Return _HasError.Equals("1")
    End Get
    Set(ByVal value As Boolean)
      If value Then
        _HasError = "1"
      Else
        _HasError = "0"
      End If
    End Set
  End Property

  Public Property [TaskErrCode] As Integer
    Get
      Return _ErrCde
    End Get
    Set(ByVal value As Integer)
      _ErrCde = value
    End Set
  End Property

  Public Property [TaskErrMsg] As String
    Get
      Return _ErrMsg
    End Get
    Set(ByVal value As String)
      _ErrMsg = ("" & value).Trim
    End Set
  End Property

  Public Property [AbortTask] As Boolean
    Get
      Return _AbortTask.Equals("1")
    End Get
    Set(ByVal value As Boolean)
      ' Like TaskAborted below, the abort request can only be raised through this property; False
      ' is ignored whatever the current value.
      If _AbortTask.Equals("1") Then
        Return
      ElseIf value Then
        _AbortTask = "1"
      End If
    End Set
  End Property

  Public Property [TaskAborted] As Boolean
    Get
      Return _Aborted.Equals("1")
    End Get
    Set(ByVal value As Boolean)
      If _Aborted.Equals("1") Then
        Return
      ElseIf value Then
        _Aborted = "1"
      End If
    End Set
  End Property
#End Region

#Region "Classs Methods"
  Public Function ToDataString(ByRef Result As String) As Boolean
    'WARNING: Values may olny be string (don't use new linecharacters in lines!)
    Try
      ' FromDataString reads the fields by position, in this order: 0 TaskID, 1 UserID (Base64 of
      ' UTF-8), 2 current, 3 max, 4 ready, 5 error, 6 error code, 7 abort request, 8 aborted, 9
      ' ErrMsg (Base64 of UTF-16). Example: task "T1" at step 3 of 10, ready and without error,
      ' gives "T1|<user>|3|10|1|0|0|0|0|<msg>". TaskID is written raw, so a "|" or line break in
      ' it would shift every later field; the Base64 fields cannot contain either.
      Result = Me.TaskID & cSEP & Convert.ToBase64String(New UTF8Encoding().GetBytes(Me.UserID)) & cSEP & Me.TaskCurrent.ToString & cSEP & Me.TaskMax.ToString _
             & cSEP & Me.[_IsReady] & cSEP & Me.[_HasError] & cSEP & Me._ErrCde.ToString _
             & cSEP & Me.[_AbortTask] & cSEP & Me.[_Aborted] & cSEP & Convert.ToBase64String(New UnicodeEncoding().GetBytes(Me._ErrMsg))
      Return True
    Catch ex As Exception
      'Nothing
      Result = String.Empty
      Return False
    End Try
  End Function

  Public Function FromDataString(ByVal Data As String) As Boolean
    Try
      ' Fields are applied by position. A line with fewer than ten fields leaves the remaining
      ' members unchanged, and extra fields are ignored. On a parse error, the fields read before
      ' it keep their new values.
      Dim Teile() As String = Data.Split(cSEP.ToCharArray)
      Dim iTeil As Integer
      For iTeil = 0 To Teile.GetUpperBound(0)
        Select Case iTeil
          ' TaskID is taken as it stands, without the trimming the property setter applies.
          Case 0 : _TaskID = Teile(iTeil)
          Case 1 : _UserID = New UTF8Encoding().GetString(Convert.FromBase64String(Teile(iTeil)))
          Case 2 : _TaskCrnt = Integer.Parse(Teile(iTeil))
          Case 3 : _TaskMax = Integer.Parse(Teile(iTeil))
          ' Going through the one-way setter means a "0" cannot clear a ready flag already set on
          ' this instance.
          Case 4 : Me.TaskIsReady = Teile(iTeil).Equals("1")
          Case 5 : Me.TaskHasError = Teile(iTeil).Equals("1")
          Case 6 : Me.TaskErrCode = Integer.Parse(Teile(iTeil))
          ' The abort flags are assigned directly, bypassing their one-way setters, so any value
          ' in the line, including "0", is taken over.
          Case 7 : _AbortTask = Teile(iTeil)
          Case 8 : _Aborted = Teile(iTeil)
          Case 9 : Me.TaskErrMsg = New UnicodeEncoding().GetString(Convert.FromBase64String(Teile(iTeil)))
        End Select
      Next
      Return True
    Catch ex As Exception
      Data = String.Empty
      Return False
    End Try
  End Function
#End Region

End Class
End Namespace
