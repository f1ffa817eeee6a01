' Holds one chunk of a larger payload: a string, the ULong start and end positions it covers, and
' a completeness flag. KsDx2DataPartDict keys chunks by DataStart, checks that each chunk starts
' one past the previous DataEnd, and joins the Data strings in start order.
Option Strict On
Option Explicit On
Option Infer Off

Namespace DEX2
Public Class KsDx2DataPart
#Region "Members"
  Private _Data As String = String.Empty
  Private _DtaStart As ULong = 0
  ''' <summary>
  ''' DataEnd is inclusive as KsDx2DataPartDict.CheckData reads it: a part covering 1..100 must be
  ''' followed by one starting at 101.
  ''' </summary>
  Private _DtaEnd As ULong = 0
  Private _isComplete As Boolean = False
#End Region

#Region "Constructors"
  Sub New()
    'nothing
  End Sub

  Sub New(ByVal xDta As String)
    Me.Data = xDta
  End Sub

  Sub New(ByVal xDta As String, ByVal Start As ULong, ByVal Ende As ULong)
    Me.Data = xDta : Me.DataStart = Start : Me.DataEnd = Ende
  End Sub

  Sub New(ByVal xDta As String, ByVal xIsComlete As Boolean)
    Me.Data = xDta : Me.IsDataComplete = xIsComlete
  End Sub

  Sub New(ByVal xDta As String, ByVal xIsComlete As Boolean, ByVal Start As ULong, ByVal Ende As ULong)
    Me.Data = xDta : Me.DataStart = Start : Me.DataEnd = Ende : Me.IsDataComplete = xIsComlete
  End Sub
#End Region

#Region "Properties"
  Public Property Data() As String
    Get
      Return _Data
    End Get
    Set(ByVal value As String)
      ' Appending to String.Empty turns Nothing into an empty string, so Data never returns
      ' Nothing.
      _Data = String.Empty & value
    End Set
  End Property

  Public Property DataStart() As ULong
    Get
      Return _DtaStart
    End Get
    Set(ByVal value As ULong)
      _DtaStart = value
    End Set
  End Property

  Public Property DataEnd() As ULong
    Get
      Return _DtaEnd
    End Get
    Set(ByVal value As ULong)
      _DtaEnd = value
    End Set
  End Property

  Public Property IsDataComplete() As Boolean
    Get
      Return _isComplete
    End Get
    Set(ByVal value As Boolean)
      _isComplete = value
    End Set
  End Property
#End Region

End Class
End Namespace
