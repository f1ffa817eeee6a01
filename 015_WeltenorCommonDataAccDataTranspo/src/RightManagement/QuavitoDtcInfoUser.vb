' Holds one user's identity and client data together with a rights collection and a groups
' collection, as a serializable object whose scalar properties each carry a TLV tag and data-type
' attribute. The constructor creates both collections, and the read-only properties hand out those
' same instances, so callers fill them in place. String setters turn a null input into an empty
' string, and only the user name is also trimmed.
Option Explicit On
Option Strict On
Option Compare Binary


Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.Tools


Namespace RightManagement
<Serializable()> <QuavitoHandleTlv(&H30500, KsTlvBinDataTypes.BinBlob)> <QuavitoCodeInfo("Alex Sample", "15.12.2009", "0.1.0", LastChangeDesc:="")> _
Public Class QuavitoDtcInfoUser

  Private _UserIDx As Int32
  Private _UserName As String = String.Empty
  Private _IsQuavito As Boolean = False
  Private _IsAdm As Boolean = False
  Private _ClientIDx As Int32
  Private _ClientID As String = String.Empty
  Private _ClientName As String = String.Empty

  ''' <summary>
  ''' Creating both collections here means a newly built instance returns non-null objects from
  ''' UserRights and UserGroups before anything is added.
  ''' </summary>
  Public Sub New()
    _Rights = New QuavitoDtcInfoUserRights
    _Groups = New QuavitoDtcInfoUserGroups
  End Sub

  <QuavitoHandleTlv(&H30501, KsTlvBinDataTypes.Int32)> _
  Public Property UserIDx() As Int32
    Get
      UserIDx = _UserIDx
    End Get
    Set(ByVal value As Int32)
      _UserIDx = value
    End Set
  End Property

  <QuavitoHandleTlv(&H30502, KsTlvBinDataTypes.String255)> _
  Public Property UserName() As String
    Get
      UserName = _UserName
    End Get
    Set(ByVal value As String)
      ' Prefixing String.Empty turns Nothing into an empty string before Trim runs, so null input
      ' stores an empty string instead of failing; for example, "  bob " is stored as "bob".
      _UserName = (String.Empty & value).Trim
    End Set
  End Property

  <QuavitoHandleTlv(&H30503, KsTlvBinDataTypes.Boolean)> _
  Public Property IsQuavitoEmpl() As Boolean
    Get
      IsQuavitoEmpl = _IsQuavito
    End Get
    Set(ByVal value As Boolean)
      _IsQuavito = value
    End Set
  End Property

  <QuavitoHandleTlv(&H30504, KsTlvBinDataTypes.Boolean)> _
  Public Property IsAdmin() As Boolean
    Get
      IsAdmin = _IsAdm
    End Get
    Set(ByVal value As Boolean)
      _IsAdm = value
    End Set
  End Property

  <QuavitoHandleTlv(&H30505, KsTlvBinDataTypes.Int32)> _
  Public Property ClientIDx() As Int32
    Get
      ClientIDx = _ClientIDx
    End Get
    Set(ByVal value As Int32)
      _ClientIDx = value
    End Set
  End Property

  <QuavitoHandleTlv(&H30506, KsTlvBinDataTypes.String255)> _
  Public Property ClientID() As String
    Get
      ClientID = _ClientID
    End Get
    Set(ByVal value As String)
      ' Uses the same null-to-empty conversion as UserName but does not trim, so leading and
      ' trailing spaces are kept; ClientName below behaves the same way.
      _ClientID = String.Empty & value
    End Set
  End Property

  <QuavitoHandleTlv(&H30507, KsTlvBinDataTypes.String255)> _
  Public Property ClientName() As String
    Get
      ClientName = _ClientName
    End Get
    Set(ByVal value As String)
      _ClientName = String.Empty & value
    End Set
  End Property

#Region " Rights/Groups Data "

  ''' <summary>
  ''' Assigned only in the constructor and exposed without a setter, so it keeps the same reference
  ''' for the object's lifetime.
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

End Class
End Namespace
