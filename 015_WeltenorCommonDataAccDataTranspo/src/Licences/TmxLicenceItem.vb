' Represents one client licence row that can be stored in a database, encoded as tagged TLV items,
' and copied by binary serialization. Attributes on the class and properties attach TLV tags and
' column names and types, and attributes on the private fields number them from 1 to 11. Setters
' normalise input: dates are clamped to a fixed range, and text goes through StringTrim or is made
' non-null. GetRowHashCode and HasDataChanged detect edits against the hash the base class keeps.
' The clone and Deserial members move whole instances through a BinaryFormatter.
Imports TmxBase01.Tools.Misc20xx.TmxStrings
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports ObleZa.Common.DAP.TlvBinary
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.Tools.Misc.TmxTools

Namespace Licences
<Serializable()> _
<TmxHandleTlv(&H31300&, KsTlvBinDataTypes.cContainerIsTagedItems)> _
<TmxCodeInfo("Alex Sample", "200.2.2010", "0.1.2", LastChangeDesc:="Änderungen am Hash, IconKey implementiert")> _
Public Class TmxLicenceItem
  Inherits DataExchange.QuavitoDbAccBase

#Region "Felder"
  ''' <summary>
  ''' Per-instance lock object used only by MyClone and MyCloneStrB64, so two threads cloning the
  ''' same instance take turns.
  ''' </summary>
  Dim _thrdObj As Object = New Object
#End Region
#Region "Konstanten"
  ''' <summary>
  ''' These bounds match the literals that the Since and UpTo setters clamp to.
  ''' </summary>
  Private Const DATEMIN As Date = #1/1/1900#
  Private Const DATEMAX As Date = #1/1/2100#
#End Region
#Region "Daten"

  <TmxGenHashHandle(1)> _
  Private _fkClientID As Integer

  <TmxGenHashHandle(2)> _
  Private _fkTGeb As Integer

  <TmxGenHashHandle(3)> _
  Private _Von As Date = #1/1/1900#

  <TmxGenHashHandle(4)> _
  Private _Bis As Date = #1/1/2100#

  <TmxGenHashHandle(5)> _
  Private _KonzNr As Integer

  <TmxGenHashHandle(6)> _
  Private _KonzID As String = String.Empty

  <TmxGenHashHandle(7)> _
  Private _VerwBeh As String = String.Empty

  <TmxGenHashHandle(8)> _
  Private _VerwKont As String = String.Empty

  <TmxGenHashHandle(9)> _
  Private _Bem As String = String.Empty

  <TmxGenHashHandle(10)> _
  Private _Locked As Boolean = False

  <TmxGenHashHandle(11)> _
  Private _Deleted As Boolean = False

#End Region
#Region "Eigenschaften, Konstruktor und Methoden"


#Region "New"
  Public Sub New()
    MyBase.New()
  End Sub
  Public Sub New(ByVal ClientID As Integer) 'Kunde eingebunden
    MyBase.New()
    fkClientID = ClientID
  End Sub

#End Region
#Region "Properties"
  <TmxHandleTlv(&H30A01&, KsTlvBinDataTypes.T_Short)> _
  <TmxDbData("fkClientID", SqlDbType.Int)> _
  Public Property fkClientID() As Integer
    Get
      Return _fkClientID
    End Get
    Set(ByVal value As Integer)
      _fkClientID = value
    End Set
  End Property

  <TmxDbData("fkTGeb", SqlDbType.Int)> _
  <TmxHandleTlv(&H30A02&, KsTlvBinDataTypes.T_Short)> _
  Public Property fkTGeb() As Integer
    Get
      Return _fkTGeb
    End Get
    Set(ByVal value As Integer)
      _fkTGeb = value
    End Set
  End Property

  <TmxHandleTlv(&H30A03&, KsTlvBinDataTypes.T_DateTimeUtc)> _
  <TmxDbData("Von", SqlDbType.DateTime)> _
  Public Property Since() As Date
    Get
      Return _Von
    End Get
    Set(ByVal value As Date)
      ' Any value before the 1900 bound is stored as that bound, any value after the 2100 bound as
      ' that bound, and anything in between unchanged. Since and UpTo are clamped separately, so
      ' nothing keeps Since before UpTo.
      Select Case value
        Case Is < #1/1/1900# : _Von = #1/1/1900#
        Case Is > #1/1/2100# : _Von = #1/1/2100#
        Case Else : _Von = value
      End Select

    End Set
  End Property

  <TmxHandleTlv(&H30A04&, KsTlvBinDataTypes.T_DateTimeUtc)> _
  <TmxDbData("Bis", SqlDbType.DateTime)> _
  Public Property UpTo() As Date
    Get
      Return _Bis
    End Get
    Set(ByVal value As Date)
      Select Case value
        Case Is < #1/1/1900# : _Bis = #1/1/1900#
        Case Is > #1/1/2100# : _Bis = #1/1/2100#
        Case Else : _Bis = value
      End Select

    End Set
  End Property

  <TmxHandleTlv(&H30A05&, KsTlvBinDataTypes.T_Short)> _
  <TmxDbData("KonzNr", SqlDbType.Int)> _
  Public Property LicenceNr() As Integer
    Get
      Return _KonzNr
    End Get
    Set(ByVal value As Integer)
      _KonzNr = value
    End Set
  End Property

  <TmxHandleTlv(&H30A06&, KsTlvBinDataTypes.T_ShortString)> _
  <TmxDbData("KonzID", SqlDbType.NVarChar)> _
  Public Property LicenceID() As String
    Get
      Return _KonzID
    End Get
    Set(ByVal value As String)
      ' Passed through StringTrim with 32 here and with 64 in VerwBeh; VerwKont gets no such
      ' limit.
      _KonzID = StringTrim(value, 32)
    End Set
  End Property

  <TmxHandleTlv(&H30A07&, KsTlvBinDataTypes.T_ShortString)> _
  <TmxDbData("VerwBeh", SqlDbType.NVarChar)> _
  Public Property VerwBeh() As String
    Get
      Return _VerwBeh
    End Get
    Set(ByVal value As String)
      _VerwBeh = StringTrim(value, 64)
    End Set
  End Property

  <TmxHandleTlv(&H30A08&, KsTlvBinDataTypes.T_ShortString)> _
  <TmxDbData("VerwKont", SqlDbType.NVarChar)> _
  Public Property VerwKont() As String
    Get
      Return _VerwKont
    End Get
    Set(ByVal value As String)
      ' Concatenating with String.Empty turns Nothing into an empty string, so _VerwKont never
      ' holds Nothing; any other text is kept exactly as given.
      _VerwKont = String.Empty & value
    End Set
  End Property

  <TmxHandleTlv(&H30A09&, KsTlvBinDataTypes.T_ShortString)> _
  <TmxDbData("Bem", SqlDbType.NVarChar)> _
  Public Property Comment() As String
    Get
      Return _Bem
    End Get
    Set(ByVal value As String)
      ' Applies the same Nothing-to-empty step, then removes leading and trailing whitespace.
      _Bem = (String.Empty & value).Trim
    End Set
  End Property

  <TmxDbData("Locked", SqlDbType.Bit)> _
  <TmxHandleTlv(&H30A0A&, KsTlvBinDataTypes.T_ShortBoolean)> _
  Public Property IsLocked() As Boolean
    Get
      Return _Locked
    End Get
    Set(ByVal value As Boolean)
      _Locked = value
    End Set
  End Property

  <TmxDbData("Deleted", SqlDbType.Bit)> _
  <TmxHandleTlv(&H30A0B&, KsTlvBinDataTypes.T_ShortBoolean)> _
  Public Property IsDeleted() As Boolean
    Get
      Return _Deleted
    End Get
    Set(ByVal value As Boolean)
      _Deleted = value
    End Set
  End Property

#End Region

  ''' <summary>
  ''' Returns a Base64 hash of this instance from TmxDataAccHashing with hash type THT_01.
  ''' HasDataChanged uses this same call, so anything that alters the result marks the item as
  ''' changed.
  ''' </summary>
  Public Overrides Function GetRowHashCode() As String
    Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.THT_01)
  End Function

  ''' <summary>
  ''' True whenever the current hash differs from MyBase.RowHash. Because Equals is called on
  ''' RowHash, it must already be set to a value other than Nothing.
  ''' </summary>
  Public Overrides Function HasDataChanged() As Boolean
    Return Not MyBase.RowHash.Equals(Me.GetRowHashCode)
  End Function

  ''' <summary>
  ''' Copies the item by serializing it into memory and deserializing it again. The stream is
  ''' rewound in between so reading starts at the first byte; any failure returns Nothing instead of
  ''' throwing.
  ''' </summary>
  Public Function MyClone() As TmxLicenceItem
    SyncLock _thrdObj
      Try
        Dim myFrm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim mStm As New System.IO.MemoryStream
        myFrm.Serialize(mStm, Me)

        mStm.Position = 0
        Return CType(myFrm.Deserialize(mStm), TmxLicenceItem)
      Catch ex As Exception
        Return Nothing
      End Try
    End SyncLock
  End Function
  ''' <summary>
  ''' Returns the serialized bytes as Base64 text, which Deserial(String) turns back into an item;
  ''' failures return an empty string.
  ''' </summary>
  Public Function MyCloneStrB64() As String
    SyncLock _thrdObj
      Try
        Dim myFrm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim mStm As New System.IO.MemoryStream
        myFrm.Serialize(mStm, Me)

        mStm.Position = 0
        Return Convert.ToBase64String(mStm.ToArray)
      Catch ex As Exception
        Return String.Empty
      End Try
    End SyncLock
  End Function
  ''' <summary>
  ''' Invalid Base64 throws inside FromBase64String and is caught here, so bad input yields Nothing.
  ''' </summary>
  Public Shared Function Deserial(ByVal DataB64 As String) As TmxLicenceItem
    Try
      Return Deserial(New System.IO.MemoryStream(Convert.FromBase64String(DataB64)))
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  Public Shared Function Deserial(ByVal Data() As Byte) As TmxLicenceItem
    Try
      Return Deserial(New System.IO.MemoryStream(Data))

    Catch ex As Exception
      Return Nothing
    End Try
  End Function
  ''' <summary>
  ''' Position is reset to 0 so a stream that was just written can be passed straight in. A failed
  ''' read, or a payload of another type failing the cast, returns Nothing.
  ''' </summary>
  Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxLicenceItem
    Try
      Dim myFrm As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
      MS.Position = 0

      Return CType(myFrm.Deserialize(MS), TmxLicenceItem)

    Catch ex As Exception
      Return Nothing
    End Try
  End Function
#End Region
End Class

End Namespace
