' Holds one database connection's settings and keeps the password only as Base64 cipher text
' encrypted with the entry's PwdKey. Constructors reset every field and then assign through the
' properties, so strings are trimmed and Nothing becomes an empty string. TmxHandleTlv attributes
' tag the class and the persisted members with an internal tag ID and a TLV data type, and
' TmxConnectionDict hands items to TmxTlvHandler for conversion; PwdKey and SessionID carry no
' such tag.
Imports System.Text
Imports Weltenor.Common.DataAcc.TlvHandling
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.Tools
Imports Weltenor.Common.Tools.Security

Namespace General
   <Serializable()> _
   <TmxHandleTlv(TmxInternTagIDs.TmxConnectionItemTID, KsTlvBinDataTypes.SKH)> _
   <TmxCodeInfo("Max Beispiel", "2009-12-04", "0.2.1", _
                LastChangeDesc:="Änderungen an den TagIDs")> _
   Public Class TmxConnectionItem

      Public Sub New()
         Me._ConnectionName = String.Empty
         Me._ServerType = TmxDbServerTypes.NoServer
         Me._ConnType = TmxConnectionTypes.NoConnection
         Me._Server = String.Empty
         Me._Database = String.Empty
         Me._UserName = String.Empty
         Me._PassWord = String.Empty
         ' By default an entry uses the dictionary's main credentials when read through
         ' TmxConnectionDict's indexer.
         Me._UseMainUserID = True
         Me._PwdKey = New Byte() {}
         Me._SessionID = String.Empty
      End Sub

      Public Sub New(ByVal xConnectionName As String, _
                     ByVal xServerType As TmxDbServerTypes, _
                     ByVal xConnectionType As TmxConnectionTypes, _
                     ByVal xServer As String, _
                     ByVal xDataBase As String)
         Me._ConnectionName = String.Empty
         Me._ServerType = TmxDbServerTypes.NoServer
         Me._ConnType = TmxConnectionTypes.NoConnection
         Me._Server = String.Empty
         Me._Database = String.Empty
         Me._UserName = String.Empty
         Me._PassWord = String.Empty
         Me._UseMainUserID = True
         Me._PwdKey = New Byte() {}
         Me._SessionID = String.Empty
         Me.ConnectionName = xConnectionName
         Me.ServerType = xServerType
         Me.ConnectionTyp = xConnectionType
         Me.Server = xServer
         Me.Database = xDataBase
         ' Entries built without credentials always rely on the main user ID.
         Me.UseMainUserID = True
      End Sub
      Public Sub New(ByVal xConnectionName As String, _
               ByVal xServerType As TmxDbServerTypes, _
               ByVal xConnectionType As TmxConnectionTypes, _
               ByVal xServer As String, _
               ByVal xDataBase As String, _
               ByVal xUserName As String, _
               ByVal xPassWord As String, _
               ByVal xPwdKey As Byte())
         Me._ConnectionName = String.Empty
         Me._ServerType = TmxDbServerTypes.NoServer
         Me._ConnType = TmxConnectionTypes.NoConnection
         Me._Server = String.Empty
         Me._Database = String.Empty
         Me._UserName = String.Empty
         Me._PassWord = String.Empty
         Me._UseMainUserID = True
         Me._PwdKey = New Byte() {}
         Me._SessionID = String.Empty
         Me.ConnectionName = xConnectionName
         Me.ServerType = xServerType
         Me.ConnectionTyp = xConnectionType
         Me.Server = xServer
         Me.Database = xDataBase
         ' PwdKey is set before PassWord because the PassWord setter encrypts with whatever key is
         ' current; swapping these lines would encrypt with the empty key.
         Me.UseMainUserID = False
         Me.PwdKey = xPwdKey
         Me.UserName = xUserName
         Me.PassWord = xPassWord
      End Sub
      Private _ConnectionName As String
      <TmxHandleTlv(TmxInternTagIDs.ConnectionName, KsTlvBinDataTypes.UCSTR)> _
      Public Property ConnectionName() As String
         Get
            Return _ConnectionName
         End Get
         Set(ByVal value As String)
            ' Trimmed names matter because TmxConnectionDict uses this value as the dictionary key
            ' and tests its length for emptiness.
            Me._ConnectionName = (String.Empty + value).Trim
         End Set
      End Property

      Private _ServerType As TmxDbServerTypes
      <TmxHandleTlv(TmxInternTagIDs.ServerType, KsTlvBinDataTypes.IN2)> _
      Public Property ServerType() As TmxDbServerTypes
         Get
            Return _ServerType
         End Get
         Set(ByVal value As TmxDbServerTypes)
            Me._ServerType = value
         End Set
      End Property

      Private _Server As String
      <TmxHandleTlv(TmxInternTagIDs.Server, KsTlvBinDataTypes.UCSTR)> _
      Public Property Server() As String
         Get
            Return _Server
         End Get
         Set(ByVal value As String)
            Me._Server = (String.Empty + value).Trim
         End Set
      End Property

      Private _Database As String
      <TmxHandleTlv(TmxInternTagIDs.Database, KsTlvBinDataTypes.UCSTR)> _
      Public Property Database() As String
         Get
            Return _Database
         End Get
         Set(ByVal value As String)
            Me._Database = (String.Empty + value).Trim
         End Set
      End Property

      Private _UserName As String

      <TmxHandleTlv(TmxInternTagIDs.UserName, KsTlvBinDataTypes.UCSTR)> _
      Public Property UserName() As String
         Get
            Return _UserName
         End Get
         Set(ByVal value As String)
            Me._UserName = (String.Empty + value).Trim
         End Set
      End Property

      ''' <summary>
      ''' The TLV attribute sits on the private field, which holds the Base64 cipher text, rather
      ''' than on the PassWord property.
      ''' </summary>
      <TmxHandleTlv(TmxInternTagIDs.PassWord, KsTlvBinDataTypes.UCSTR)> _
      Private _PassWord As String
      Public Property PassWord() As String
         Get
            ' Each read decodes the Base64 text and decrypts it with the current _PwdKey, then
            ' decodes the bytes as UTF-16 text.
            Return (New UnicodeEncoding).GetString(TmxCrytography.DecryptData(Convert.FromBase64String(Me._PassWord), Me._PwdKey))
         End Get
         Set(ByVal value As String)
            Dim OrigPW As String = (String.Empty + value).Trim
            ' The cipher text is bound to the key at the time of setting; changing PwdKey later
            ' does not re-encrypt, so the getter then decrypts with the new key.
            Me._PassWord = Convert.ToBase64String(TmxCrytography.EncryptData((New UnicodeEncoding).GetBytes(OrigPW), Me._PwdKey))
         End Set
      End Property

      Private _UseMainUserID As Boolean
      <TmxHandleTlv(TmxInternTagIDs.UseMainUserID, KsTlvBinDataTypes.TLBOOL)> _
      Public Property UseMainUserID() As Boolean
         Get
            Return Me._UseMainUserID
         End Get
         Set(ByVal value As Boolean)
            Me._UseMainUserID = value
         End Set
      End Property

      <NonSerialized()> _
      Private _PwdKey() As Byte
      ''' <summary>
      ''' The getter returns the stored array itself, so changing its contents changes the key used
      ''' by PassWord.
      ''' </summary>
      Public Property PwdKey() As Byte()
         Get
            Return Me._PwdKey
         End Get
         Set(ByVal value As Byte())
            ' Nothing is stored as an empty array, so the encryption calls never receive a Nothing
            ' key.
            If value Is Nothing Then
               Me._PwdKey = New Byte() {}
            Else
               Me._PwdKey = value
            End If
         End Set
      End Property
      Private _ConnType As TmxConnectionTypes
      <TmxHandleTlv(TmxInternTagIDs.ConnectionType, KsTlvBinDataTypes.IN2)> _
      Public Property ConnectionTyp() As TmxConnectionTypes
         Get
            Return Me._ConnType
         End Get
         Set(ByVal value As TmxConnectionTypes)
            Me._ConnType = value
         End Set
      End Property
      ''' <summary>
      ''' Excluded from binary serialisation and not TLV-tagged, so a session ID lasts only for the
      ''' object's lifetime.
      ''' </summary>
      <NonSerialized()> _
      Private _SessionID As String
      Public Property SessionID() As String
         Get
            Return Me._SessionID
         End Get
         Set(ByVal value As String)
            Me._SessionID = (String.Empty + value).Trim
         End Set
      End Property

      Public Overrides Function ToString() As String
         ' Falls back to the type name while no connection name is set.
         If ConnectionName.Length < 1 Then
            Return MyBase.ToString
         Else
            Return ConnectionName
         End If

      End Function
   End Class

End Namespace
