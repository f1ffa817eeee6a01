' Gives task code a single object for reporting progress: it writes counters, action text and
' error fields into a QuavitoProgressInfo. When a QuavitoProgressHdlr is attached, each reporting
' method also stamps the handler's LastAction. With no record attached, the updates do nothing and
' the getters return 0 or an empty string, so task code can report without checking first.
Namespace FktHdl
  Public Class QuavitoProgressWriter
    Private _InfoItem As QuavitoProgressInfo
    Private _Handler As QuavitoProgressHdlr

    Public Sub New()
    End Sub

    ''' <summary>
    ''' ByRef only changes how the argument is passed; the writer stores the reference and never
    ''' reassigns the caller's variable.
    ''' </summary>
    Public Sub New(ByRef PrgrssInfo As QuavitoProgressInfo)
      Me._InfoItem = PrgrssInfo
    End Sub

    Public Sub New(ByRef PrgrssHdlr As QuavitoProgressHdlr)
      ' The writer binds to the handler's own progress record, so updates made here show up in the
      ' handler's TaskInfo.
      Me._Handler = PrgrssHdlr
      If Not PrgrssHdlr Is Nothing Then
        Me._InfoItem = PrgrssHdlr.TaskInfo
      End If
    End Sub

    Public Sub IncPrgr1()
      If Not Me._InfoItem Is Nothing Then
        ' Counters change by a plain read-modify-write on the record, without a lock.
        Me._InfoItem.Prg1Crt += 1
      End If
      '-
      If Not Me._Handler Is Nothing Then
        ' The handler's setter ignores earlier times, so this can only move LastAction forward.
        Me._Handler.LastAction = Now
      End If
    End Sub

    Public Sub DecrPrgr1()
      If Not Me._InfoItem Is Nothing Then
        Me._InfoItem.Prg1Crt -= 1
      End If
      '-
      If Not Me._Handler Is Nothing Then
        Me._Handler.LastAction = Now
      End If
    End Sub

    Public Sub AddPrgr1(ByVal Value As Integer)
      If Not Me._InfoItem Is Nothing Then
        Me._InfoItem.Prg1Crt += Value
      End If
      '-
      If Not Me._Handler Is Nothing Then
        Me._Handler.LastAction = Now
      End If
    End Sub

    Public Sub IncPrgr2()
      If Not Me._InfoItem Is Nothing Then
        Me._InfoItem.Prg2Crt += 1
      End If
      '-
      If Not Me._Handler Is Nothing Then
        Me._Handler.LastAction = Now
      End If
    End Sub

    Public Sub DecrPrgr2()
      If Not Me._InfoItem Is Nothing Then
        Me._InfoItem.Prg2Crt -= 1
      End If
      '-
      If Not Me._Handler Is Nothing Then
        Me._Handler.LastAction = Now
      End If
    End Sub

    Public Sub AddPrgr2(ByVal Value As Integer)
      If Not Me._InfoItem Is Nothing Then
        Me._InfoItem.Prg2Crt += Value
      End If
      '-
      If Not Me._Handler Is Nothing Then
        Me._Handler.LastAction = Now
      End If
    End Sub

    Public Sub SetError(ByVal ErrNr As Integer, ByVal ErrMsg As String)
      If Not Me._InfoItem Is Nothing Then
        Me._InfoItem.TaskErrNr = ErrNr
        Me._InfoItem.TaskErr = ErrMsg
      End If
      '-
      If Not Me._Handler Is Nothing Then
        Me._Handler.LastAction = Now
      End If
    End Sub

    Public Sub SetAction(ByVal Action As String)
      If Not Me._InfoItem Is Nothing Then
        Me._InfoItem.CrntAction = Action
      End If
      '-
      If Not Me._Handler Is Nothing Then
        Me._Handler.LastAction = Now
      End If
    End Sub

    '-
    '++ Properties
    '-
    Public Property Prg1Crnt() As Integer
      Get
        If Me._InfoItem IsNot Nothing Then
          Return Me._InfoItem.Prg1Crt
        Else
          Return 0
        End If
      End Get
      Set(ByVal Value As Integer)
        ' Unlike the reporting methods above, the property setters leave the handler's LastAction
        ' unchanged.
        If Me._InfoItem IsNot Nothing Then
          Me._InfoItem.Prg1Crt = Value
        End If
      End Set
    End Property

    Public Property Prg1Max() As Integer
      Get
        If Me._InfoItem IsNot Nothing Then
          Return Me._InfoItem.Prg1Max
        Else
          Return 0
        End If
      End Get
      Set(ByVal Value As Integer)
        If Me._InfoItem IsNot Nothing Then
          Me._InfoItem.Prg1Max = Value
        End If
      End Set
    End Property
    '-
    Public Property Prg2Crnt() As Integer
      Get
        If Me._InfoItem IsNot Nothing Then
          Return Me._InfoItem.Prg2Crt
        Else
          Return 0
        End If
      End Get
      Set(ByVal Value As Integer)
        If Me._InfoItem IsNot Nothing Then
          Me._InfoItem.Prg2Crt = Value
        End If
      End Set
    End Property

    Public Property Prg2Max() As Integer
      Get
        If Me._InfoItem IsNot Nothing Then
          Return Me._InfoItem.Prg2Max
        Else
          Return 0
        End If
      End Get
      Set(ByVal Value As Integer)
        If Me._InfoItem IsNot Nothing Then
          Me._InfoItem.Prg2Max = Value
        End If
      End Set
    End Property

    Public Property CrntAction() As String
      Get
        If Me._InfoItem IsNot Nothing Then
          Return Me._InfoItem.CrntAction
        Else
          Return String.Empty
        End If
      End Get
      Set(ByVal Value As String)
        If Me._InfoItem IsNot Nothing Then
          Me._InfoItem.CrntAction = Value
        End If
      End Set
    End Property

    '- Indirect aceess to tasks information
    Public Property TaskInfoItem() As QuavitoProgressInfo
      Get
        Return Me._InfoItem
      End Get
      Set(ByVal Value As QuavitoProgressInfo)
        ' Changes only the record. A handler set earlier stays attached, so its LastAction keeps
        ' being stamped while progress goes to this other record.
        Me._InfoItem = Value
      End Set
    End Property

    '- Indirect aceess to tasks handler
    Public Property TaskHandler() As QuavitoProgressHdlr
      Get
        Return Me._Handler
      End Get
      Set(ByVal Value As QuavitoProgressHdlr)
        Me._Handler = Value
        ' Setting Nothing detaches the handler but keeps the previous record.
        If Not Me._Handler Is Nothing Then
          Me._InfoItem = Me._Handler.TaskInfo
        End If
      End Set
    End Property
    '-
    Public Sub AbortTaskCheck()
      ' Unlike the handler's ThrowAbortException, this tolerates a missing record and in that case
      ' never throws.
      If Not Me._InfoItem Is Nothing AndAlso Me._InfoItem.IsToAbort Then
        Throw New QuavitoTaskAbortException
      End If
    End Sub

  End Class
End Namespace
