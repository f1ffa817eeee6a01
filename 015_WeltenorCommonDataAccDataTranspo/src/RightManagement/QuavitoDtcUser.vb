' Models a user account row on top of QuavitoDbAccBase, with login and real names, a validity
' window, the password hash and its expiry settings, edit, lock and delete flags, and a comment,
' plus rights and groups collections created in the constructor. Setters normalise their input:
' strings go through QuavitoTools.StringTrim with a size limit, dates are clamped between fixed
' bounds, and the password validity is clamped to 0–365 days. GetRowHashCode hashes the object
' with SHA1, and HasDataChanged compares a freshly computed hash with RowHash to detect edits.
Option Explicit On
Option Strict On
Option Compare Binary


Imports Weltenor.Common.DataAcc.TlvHandling
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.Tools
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.DataExchange
Imports QuavitoBase


Namespace RightManagement
<Serializable()> <QuavitoCodeInfo("Alex Sample", "15.02.2010", "0.1.0", LastChangeDesc:="")> <QuavitoHandleTlv(&H31200, KsTlvBinDataTypes.BinBlob)> _
Public Class QuavitoDtcUser : Inherits QuavitoDbAccBase

  ''' <summary>
  ''' Indices 1 to 11 are unique across these fields. _Rights and _Groups carry no
  ''' QuavitoGenHashHandle attribute.
  ''' </summary>
  <QuavitoGenHashHandle(1)> Private _UsrName As String = String.Empty
  <QuavitoGenHashHandle(2)> Private _RealName As String = String.Empty
  ''' <summary>
  ''' The start defaults to the lower date bound and the end to the upper bound, so a new user's
  ''' validity window is as wide as the setters allow.
  ''' </summary>
  <QuavitoGenHashHandle(3)> Private _ValidFrom As DateTime = #1/1/1900#
  <QuavitoGenHashHandle(4)> Private _ValidUpTo As DateTime = #1/1/2100#
  <QuavitoGenHashHandle(5)> Private _PwdHash As String = String.Empty
  <QuavitoGenHashHandle(6)> Private _PwdValidDays As Int32
  <QuavitoGenHashHandle(7)> Private _pwdLastChange As DateTime = #1/1/1900#
  ''' <summary>
  ''' Unlike Locked and Deleted, which default to False, this flag starts as True.
  ''' </summary>
  <QuavitoGenHashHandle(8)> Private _IsToEdit As Boolean = True
  <QuavitoGenHashHandle(9)> Private _Comment As String = String.Empty
  <QuavitoGenHashHandle(10)> Private _Locked As Boolean
  <QuavitoGenHashHandle(11)> Private _Deleted As Boolean

  Public Sub New()
    _Rights = New QuavitoDtcInfoUserRights
    _Groups = New QuavitoDtcInfoUserGroups
  End Sub

#Region " Properties "

  <QuavitoHandleTlv(&H31201, KsTlvBinDataTypes.String255)>
  Public Property UsrName() As String
    Get
      UsrName = _UsrName
    End Get
    Set(ByVal value As String)
      ' Passes a limit of 64 to QuavitoTools.StringTrim; RealName uses 128 and PwdHash uses 64.
      _UsrName = QuavitoTools.StringTrim(value, 64)
    End Set
  End Property

  <QuavitoHandleTlv(&H31202, KsTlvBinDataTypes.String255)> 
  Public Property RealName() As String
    Get
      RealName = _RealName
    End Get
    Set(ByVal value As String)
      _RealName = QuavitoTools.StringTrim(value, 128)
    End Set
  End Property

  <QuavitoHandleTlv(&H31203, KsTlvBinDataTypes.DateTime48)> 
  Public Property ValidFrom() As DateTime
    Get
      ValidFrom = _ValidFrom
    End Get
    Set(ByVal value As DateTime)
      ' Values before the lower bound are raised to it. A time later on the upper bound's own day,
      ' up to 11:59:59 PM, is stored unchanged, while anything after that is reset to the bound's
      ' midnight, so a stored value can slightly exceed the reset value.
      Select Case value
        Case Is < #1/1/1900# : _ValidFrom = #1/1/1900#
        Case Is > #1/1/2100 11:59:59 PM# : _ValidFrom = #1/1/2100#
        Case Else : _ValidFrom = value
      End Select
    End Set
  End Property

  <QuavitoHandleTlv(&H31204, KsTlvBinDataTypes.DateTime48)> 
  Public Property ValidUpTo() As DateTime
    Get
      ValidUpTo = _ValidUpTo
    End Get
    Set(ByVal value As DateTime)
      ' Uses the same clamping as ValidFrom; nothing in this setter checks that the end comes
      ' after the start.
      Select Case value
        Case Is < #1/1/1900# : _ValidUpTo = #1/1/1900#
        Case Is > #1/1/2100 11:59:59 PM# : _ValidUpTo = #1/1/2100#
        Case Else : _ValidUpTo = value
      End Select
    End Set
  End Property

  <QuavitoHandleTlv(&H31205, KsTlvBinDataTypes.String255)> 
  Public Property PwdHash() As String
    Get
      PwdHash = _PwdHash
    End Get
    Set(ByVal value As String)
      _PwdHash = QuavitoTools.StringTrim(value, 64)
    End Set
  End Property

  <QuavitoHandleTlv(&H31206, KsTlvBinDataTypes.Int32)>
  Public Property PwdValidDays() As Int32
    Get
      PwdValidDays = _PwdValidDays
    End Get
    Set(ByVal value As Int32)
      ' For example, 400 is stored as 365, -5 as 0, and 30 stays 30.
      If value < 0 Then
        _PwdValidDays = 0
      ElseIf value > 365 Then
        _PwdValidDays = 365
      Else
        _PwdValidDays = value
      End If
    End Set
  End Property

  <QuavitoHandleTlv(&H31207, KsTlvBinDataTypes.DateTime48)>
  Public Property PwdLastChange() As DateTime
    Get
      PwdLastChange = _pwdLastChange
    End Get
    Set(ByVal value As DateTime)
      ' Uses the same bounds and reset behaviour as the validity dates.
      Select Case value
        Case Is < #1/1/1900# : _pwdLastChange = #1/1/1900#
        Case Is > #1/1/2100 11:59:59 PM# : _pwdLastChange = #1/1/2100#
        Case Else : _pwdLastChange = value
      End Select
    End Set
  End Property

  <QuavitoHandleTlv(&H31208, KsTlvBinDataTypes.Boolean)>
  Public Property IsToEdit() As Boolean
    Get
      IsToEdit = _IsToEdit
    End Get
    Set(ByVal value As Boolean)
      _IsToEdit = value
    End Set
  End Property

  <QuavitoHandleTlv(&H31209, KsTlvBinDataTypes.String255)>
  Public Property Comment() As String
    Get
      Comment = _Comment
    End Get
    Set(ByVal value As String)
      ' Trimmed and null-safe, but unlike the name fields it gets no length limit here.
      _Comment = (String.Empty & value).Trim
    End Set
  End Property

  <QuavitoHandleTlv(&H3120A, KsTlvBinDataTypes.Boolean)>
  Public Property Locked() As Boolean
    Get
      Locked = _Locked
    End Get
    Set(ByVal value As Boolean)
      _Locked = value
    End Set
  End Property

  <QuavitoHandleTlv(&H3120B, KsTlvBinDataTypes.Boolean)>
  Public Property Deleted() As Boolean
    Get
      Deleted = _Deleted
    End Get
    Set(ByVal value As Boolean)
      _Deleted = value
    End Set
  End Property

#End Region

#Region " Rights/Groups Data "

  ''' <summary>
  ''' Has the same constructor-only assignment and read-only exposure as the groups field below.
  ''' </summary>
  Private _Rights As QuavitoDtcInfoUserRights
  Public ReadOnly Property UserRights() As QuavitoDtcInfoUserRights
    Get
      UserRights = _Rights
    End Get
  End Property

  Private _Groups As QuavitoDtcInfoUserGroups
  Public ReadOnly Property UserGroups() As QuavitoDtcInfoUserGroups
    Get
      UserGroups = _Groups
    End Get
  End Property

#End Region

#Region " Public Methods "

  Public Overrides Function GetRowHashCode() As String
    ' The fields are passed directly, not through the setters, so any change SwapDates makes to
    ' them skips the clamping and is included in the hash that follows.
    QuavitoTools.SwapDates(_ValidFrom,_ValidUpTo)
    GetRowHashCode = QuavitoDataAccHashing.GetQuavitoHashB64(Me, QuavitoHashTypes.SHA1)
  End Function

  Public Overrides Function HasDataChanged() As Boolean
    ' Recomputes the hash on every call, so SwapDates runs each time, and compares the result with
    ' the stored RowHash; any difference in the hashed data reports True.
    HasDataChanged = Not RowHash.Equals(GetRowHashCode)
  End Function

#End Region

End Class
End Namespace
