' Holds one customer cash-register control record as a serializable data object whose properties
' carry both database column and TLV tag attributes, with the date, text and number setters
' normalizing every value on assignment. Data enters through the property setters, through
' FromKsDataRow from a parsed KsDataRow or text line, or through the Shared Deserial overloads
' from BinaryFormatter bytes. It leaves through MyClone and MyCloneStrB64 or the inherited
' database and TLV handling. Change detection compares the inherited RowHash with a fresh MD5
' Base64 hash from GetRowHashCode, so RowHash must have been filled before HasDataChanged is
' called.
Imports ObleZa.Common
Imports Weltenor.Common
Imports Weltenor.Common.Tools
Imports Weltenor.Common.Tools.Misc
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.General

Namespace TControling.TmxKdCtrl.DataTransfObj

  ''' <summary>
  ''' Daten-Sättze des Weltenor-Kunden-Kassen-Controlling wie sie vom Server verarbeitet werden werden. <br />
  ''' Die Daten werden vom Weltenor-Server in der Datenbank verwaltet. 
  ''' Die Objekte sind für die Datenübertragung, 
  ''' Datenspeicherung (Serialisierung, Deserialisierung) mittels BinaryFormatter geeignet. <br/>
  ''' </summary>
  <TmxHandleTlv(65797, DAP.TlvBinary.KsTlvBinDataTypes.Block Or DAP.TlvBinary.KsTlvBinDataTypes.fMasked Or DAP.TlvBinary.KsTlvBinDataTypes.subType1)> _
  <Serializable()> _
  <TmxCodeInfo("Jan Muster", "30.04.2010", "0.2.0", _
               LastChangeDesc:="KSCD-DataRow-Behandlung eingefügt (06.07.2013)")> _
  Public Class TmxTimControlItem
    Inherits TmxDbAccBase
    Implements ITmxSvrLstHdlrItemTypes

#Region " Members und Properties "
    ''' <summary>
    ''' Date.MaxValue in Serial-Frame nicht zulässig da byte-Array zum Inhalt des Frames wird, 
    ''' zumal es unklar ist wie die Kodierung der Bytes bei BinaryFormatter erfolgt.
    ''' </summary>
    Private Const DATEMAX As DateTime = #1/1/2100#
    ''' <summary>
    ''' Date.MinValue in Serial-Frame nicht zulässig da byte-Array zum Inhalt des Frames wird, 
    ''' zumal es unklar ist wie die Kodierung der Bytes bei BinaryFormatter erfolgt.
    ''' </summary>
    Private Const DATEMIN As DateTime = #1/1/1900#

    ''' <summary>
    ''' Lock object shared by MyClone and MyCloneStrB64 so that serializing one instance happens on
    ''' one thread at a time; as a field it is serialized too, which is why TimControlItemBinder
    ''' must admit System.Object.
    ''' </summary>
    Private _thrdObj As New Object
    ''' <summary>
    ''' The data fields carry TmxGenHashHandle numbers 1 to 17, while _thrdObj carries none.
    ''' </summary>
    <TmxGenHashHandle(1)> Private _fkClientID As Int32 = 0
    <TmxGenHashHandle(2)> Private _TimSerNr As String = String.Empty
    <TmxGenHashHandle(3)> Private _TimTpID As String = String.Empty  'Hersteller
    ''' <summary>
    ''' Defaults to -1, and the TimTpIdNr setter folds every negative input back to -1, so -1 is the
    ''' only negative value this field ever holds.
    ''' </summary>
    <TmxGenHashHandle(4)> Private _TimTpIdNr As Int32 = -1   'Zertifikat-Nummer
    <TmxGenHashHandle(5)> Private _TimPubKey As String = String.Empty
    <TmxGenHashHandle(6)> Private _TimKeyFile As String = String.Empty
    <TmxGenHashHandle(7)> Private _TimCert As String = String.Empty
    <TmxGenHashHandle(8)> Private _TimCertFile As String = String.Empty
    ''' <summary>
    ''' The range starts fully open, from DATEMIN up to DATEMAX, so a new item never holds
    ''' DateTime.MinValue or DateTime.MaxValue.
    ''' </summary>
    <TmxGenHashHandle(9)> Private _TimFrom As DateTime = DATEMIN
    <TmxGenHashHandle(10)> Private _TimUpTo As DateTime = DATEMAX
    <TmxGenHashHandle(11)> Private _CertUpTo As DateTime = DATEMAX
    <TmxGenHashHandle(12)> Private _CertLocked As Boolean = False
    <TmxGenHashHandle(13)> Private _TimLocked As Boolean = False
    <TmxGenHashHandle(14)> Private _TmxLock As Boolean = False
    <TmxGenHashHandle(15)> Private _Deleted As Boolean = False
    <TmxGenHashHandle(16)> Private _TransfKey As String = String.Empty
    <TmxGenHashHandle(17)> Private _TimProfilNr As Int32 = 0
#End Region

    Public Sub New()
      MyBase.new()
    End Sub

    ''' <summary>
    ''' Assigns through the property rather than the field, so any later logic added to the
    ''' fkClientID setter also applies here.
    ''' </summary>
    Public Sub New(ByVal fkCltID As Int32)
      MyBase.New()
      Me.fkClientID = fkCltID
    End Sub

#Region " Properties / Public "
    ''' <summary>
    ''' Each public property pairs a database column name and SQL type with a TLV tag and handler
    ''' type, and the property name is what FromKsDataRow matches against incoming field names.
    ''' </summary>
    <TmxDbData("fkClientID", SqlDbType.Int), _
     TmxHandleTlv(C_TLV_fkClientID, HandleTlv.Deep.HandleTypeInt)> _
    Public Property fkClientID() As Int32
      Get
        Return _fkClientID
      End Get
      Set(ByVal value As Int32)
        _fkClientID = value
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimSerNr, HandleTlv.Deep.HandleTypeText_L1), _
    TmxDbData("TimSerNr", SqlDbType.NVarChar)> _
    Public Property TimSerNr() As String
      Get
        Return _TimSerNr
      End Get
      Set(ByVal value As String)
        ' The value goes through TmxTools.StringTrim with 384 as its second argument, and TimTpID
        ' and TransfKey use 16 and 128 the same way.
        _TimSerNr = TmxTools.StringTrim(value, 384)
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimTpId, HandleTlv.Deep.HandleTypeText_L1), _
    TmxDbData("TimTpID", SqlDbType.NVarChar)> _
    Public Property TimTpID() As String
      Get
        Return _TimTpID
      End Get
      Set(ByVal value As String)
        _TimTpID = TmxTools.StringTrim(value, 16)
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimTpIdNr, HandleTlv.Deep.HandleTypeInt), _
    TmxDbData("TimTpIdNr", SqlDbType.Int)> _
    Public Property TimTpIdNr() As Int32
      Get
        Return _TimTpIdNr
      End Get
      Set(ByVal value As Int32)
        ' For example, -5 is stored as -1, while 0 and 7 are stored unchanged.
        If value < 0 Then
          _TimTpIdNr = -1
        Else
          _TimTpIdNr = value
        End If
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimPubKey, HandleTlv.Deep.HandleTypeText_L1), _
    TmxDbData("TimPubKey", SqlDbType.NVarChar)> _
    Public Property TimPubKey() As String
      Get
        Return _TimPubKey
      End Get
      Set(ByVal value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string, so the getter never
        ' returns Nothing; the text is otherwise stored unchanged.
        _TimPubKey = String.Empty & value
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimKeyFile, HandleTlv.Deep.HandleTypeText_L1), _
    TmxDbData("TimKeyFile", SqlDbType.NVarChar)> _
    Public Property TimKeyFile() As String
      Get
        Return _TimKeyFile
      End Get
      Set(ByVal value As String)
        ' Nothing becomes an empty string first, and then leading and trailing whitespace is
        ' removed, unlike TimPubKey and TimCert, which keep their whitespace.
        _TimKeyFile = (String.Empty & value).Trim
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimCert, HandleTlv.Deep.HandleTypeText_L1), _
    TmxDbData("TimCert", SqlDbType.NVarChar)> _
    Public Property TimCert() As String
      Get
        Return _TimCert
      End Get
      Set(ByVal value As String)
        _TimCert = String.Empty & value
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimCertFile, HandleTlv.Deep.HandleTypeText_L1), _
    TmxDbData("TimCertFile", SqlDbType.NVarChar)> _
    Public Property TimCertFile() As String
      Get
        Return _TimCertFile
      End Get
      Set(ByVal value As String)
        _TimCertFile = (String.Empty & value).Trim
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimFrom, HandleTlv.Deep.HandleTypeDateTime), _
    TmxDbData("TimFrom", SqlDbType.DateTime)> _
    Public Property TimFrom() As DateTime
      Get
        Return _TimFrom
      End Get
      Set(ByVal value As DateTime)
        ' Clamps into DATEMIN..DATEMAX: DateTime.MinValue is stored as DATEMIN, DateTime.MaxValue
        ' as DATEMAX, and anything in between unchanged.
        If value < DATEMIN Then
          _TimFrom = DATEMIN
        ElseIf value > DATEMAX Then
          _TimFrom = DATEMAX
        Else
          _TimFrom = value
        End If
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimUpTo, HandleTlv.Deep.HandleTypeDateTime), _
    TmxDbData("TimUpTo", SqlDbType.DateTime)> _
    Public Property TimUpTo() As DateTime
      Get
        Return _TimUpTo
      End Get
      Set(ByVal value As DateTime)
        ' Uses >= where the other date setters use >, but a value equal to DATEMAX ends up as
        ' DATEMAX either way, so the stored result is the same.
        If value < DATEMIN Then
          _TimUpTo = DATEMIN
        ElseIf value >= DATEMAX Then
          _TimUpTo = DATEMAX
        Else
          _TimUpTo = value
        End If
      End Set
    End Property

    <TmxHandleTlv(C_TLV_CertUpTo, HandleTlv.Deep.HandleTypeDateTime), _
    TmxDbData("CertUpTo", SqlDbType.DateTime)> _
    Public Property CertUpTo() As DateTime
      Get
        Return _CertUpTo
      End Get
      Set(ByVal value As DateTime)
        If value < DATEMIN Then
          _CertUpTo = DATEMIN
        ElseIf value > DATEMAX Then
          _CertUpTo = DATEMAX
        Else
          _CertUpTo = value
        End If
      End Set
    End Property

    <TmxHandleTlv(C_TLV_CertLocked, HandleTlv.Deep.HandleTypeBoolean), _
    TmxDbData("CertLocked", SqlDbType.Bit)> _
    Public Property CertLocked() As Boolean
      Get
        Return _CertLocked
      End Get
      Set(ByVal value As Boolean)
        _CertLocked = value
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimLocked, HandleTlv.Deep.HandleTypeBoolean), _
    TmxDbData("TimLocked", SqlDbType.Bit)> _
    Public Property TimLocked() As Boolean
      Get
        Return _TimLocked
      End Get
      Set(ByVal value As Boolean)
        _TimLocked = value
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TmxLock, HandleTlv.Deep.HandleTypeBoolean), _
    TmxDbData("TmxLock", SqlDbType.Bit)> _
    Public Property TmxLock() As Boolean
      Get
        Return _TmxLock
      End Get
      Set(ByVal value As Boolean)
        _TmxLock = value
      End Set
    End Property

    ''' <summary>
    ''' The property name IsDeleted differs from its column and incoming field name, Deleted, which
    ''' is the name FromKsDataRow matches.
    ''' </summary>
    <TmxHandleTlv(C_TLV_DataRowDeleted, HandleTlv.Deep.HandleTypeBoolean), _
      TmxDbData("Deleted", SqlDbType.Bit)> _
      Public Property IsDeleted() As Boolean
      Get
        Return _Deleted
      End Get
      Set(ByVal value As Boolean)
        _Deleted = value
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TransfKey, HandleTlv.Deep.HandleTypeText_L1), _
    TmxDbData("TransfKey", SqlDbType.NVarChar)> _
    Public Property TransfKey() As String
      Get
        Return _TransfKey
      End Get
      Set(ByVal value As String)
        _TransfKey = TmxTools.StringTrim(value, 128)
      End Set
    End Property

    <TmxHandleTlv(C_TLV_TimProfilNr, HandleTlv.Deep.HandleTypeInt), _
  TmxDbData("TimProfilNr", SqlDbType.Int)> _
    Public Property TimProfilNr() As Int32
      Get
        Return _TimProfilNr
      End Get
      Set(ByVal value As Int32)
        _TimProfilNr = value
      End Set
    End Property
#End Region

    ''' <summary>
    ''' Die geerbte Methode GetRowHashCode() überprüft alle Eigenschaftsfelder die speziell behandlet werden sollen.
    ''' </summary>
    Public Overrides Function GetRowHashCode() As String
      ' The hash is computed over the whole object by TmxDataAccHashing as MD5 and returned as
      ' Base64 text, which is the same form HasDataChanged compares with RowHash.
      Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.md5)
    End Function

    ''' <summary>
    ''' Vergleicht aktuellen Datensatz mit letztem Snapshot und 
    ''' bestimmt ob der Datensatz neu ist, 
    ''' ob der DS geändert wurde, oder
    ''' ob der DS gelöscht ist.
    ''' </summary>
    Public Overrides Function HasDataChanged() As Boolean
      ' True whenever the current hash differs from the stored RowHash, which includes a RowHash
      ' left empty because no snapshot was ever taken.
      Return (RowHash.Equals(GetRowHashCode()) = False)
    End Function

    ''' <summary>
    ''' Gibt den Primärschlüssel der für das Item in der Datenbank verwendet wird zurück.
    ''' </summary>
    Public Function getKey() As String Implements ITmxSvrLstHdlrItemTypes.getKey
      ' For example, TimTpID "ABC" with TimTpIdNr 7 gives "ABC/7", and a new item with the
      ' defaults gives "/-1".
      Return _TimTpID & "/" & _TimTpIdNr.ToString
    End Function

    ''' <summary>
    ''' Überträgt Daten aus der übergebenen Data-Line (directory, Base64 codiert) in das Objekt
    ''' </summary>
    Public Function FromKsDataRow(ByVal DataLine As String, ByVal IsBase64 As Boolean, _
                                    ByRef HasError As Boolean) As Boolean
      ' An exception thrown here is caught and the function falls out without a Return, so it
      ' yields False, the Boolean default.
      Try
        Dim DataRow As New ObleZa.Common.Server.Data.KsDataRow
        ' FromDataLine parses the line, decoding Base64 first when IsBase64 is True, and reports
        ' through the ByRef HasError; only a successful parse is passed on to the KsDataRow
        ' overload.
        If DataRow.FromDataLine(DataLine, IsBase64, HasError) Then
          Return FromKsDataRow(DataRow)
        End If
        Return False
      Catch ex As Exception
      End Try
    End Function

    ''' <summary>
    ''' Überträgt Daten aus der DatenStzruktur in das Objekt
    ''' </summary>
    Public Function FromKsDataRow(ByVal KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
      Try
        With KsRow
          ' Rejects any row whose $TDID marker is not this record type, compared without regard to
          ' case, so "TMXTIMCTRLDATA" is also accepted; nothing is assigned before this check.
          If .Field("$TDID").GetString.ToLower <> "TmxTimCtrlData".ToLower Then Return False

          Dim idx As Integer
          ' Walks the fields from 1 through FieldCount, so the order of fields in the row does not
          ' matter and a field name that appears twice leaves the later value.
          For idx = 1 To .FieldCount
            ' Names are lowered on both sides, so matching ignores case, and unknown field names
            ' fall through without effect.
            Select Case .Field(idx).Name.ToLower
              ' Each assignment goes through the property setter, so incoming values get the same
              ' clamping, trimming and -1 folding as direct assignments.
              Case "Id".ToLower
                IDint32 = .Field(idx).GetInt32
              Case "fkClientID".ToLower
                fkClientID = .Field(idx).GetInt32
              Case "TransfKey".ToLower
                TransfKey = .Field(idx).GetString
              Case "TimSerNr".ToLower
                TimSerNr = .Field(idx).GetString
              ' TimVersion is recognized but has no target, so its value is dropped; ResState
              ' below is handled the same way.
              Case "TimVersion".ToLower
              Case "TimTpId".ToLower
                TimTpID = .Field(idx).GetString
              Case "TimTpIdNr".ToLower
                TimTpIdNr = .Field(idx).GetInt32
              Case "TimPubKey".ToLower
                TimPubKey = .Field(idx).GetString
              Case "TimKeyFile".ToLower
                TimKeyFile = .Field(idx).GetString
              Case "TimCert".ToLower
                TimCert = .Field(idx).GetString
              Case "TimCertFile".ToLower
                TimCertFile = .Field(idx).GetString
              Case "TimFrom".ToLower
                TimFrom = .Field(idx).GetDateTime
              Case "TimUpTo".ToLower
                TimUpTo = .Field(idx).GetDateTime
              Case "CertUpTo".ToLower
                CertUpTo = .Field(idx).GetDateTime
              Case "CertLocked".ToLower
                CertLocked = .Field(idx).GetBoolean
              Case "TimLocked".ToLower
                TimLocked = .Field(idx).GetBoolean
              Case "TmxLock".ToLower
                TmxLock = .Field(idx).GetBoolean
              Case "TimProfilNr".ToLower
                TimProfilNr = .Field(idx).GetInt32
              Case "Deleted".ToLower
                IsDeleted = .Field(idx).GetBoolean

                'Altlasten - Abfang
              Case "RowHash".ToLower
                RowHash = .Field(idx).GetString
              Case "RowState".ToLower
                RowState = .Field(idx).GetInt32
              Case "RowUser".ToLower
                RowUser = .Field(idx).GetInt32
              Case "RowComp".ToLower
                RowComp = .Field(idx).GetString
              Case "RowProg".ToLower
                RowProg = .Field(idx).GetString
              Case "RowTime".ToLower
                RowTime = .Field(idx).GetDateTime
              Case "DataUser".ToLower
                DataUser = .Field(idx).GetInt32
              Case "DataComp".ToLower
                DataComp = .Field(idx).GetString
              Case "DataProg".ToLower
                DataProg = .Field(idx).GetString
              Case "DataTime".ToLower
                DataTime = .Field(idx).GetDateTime
              Case "ResState".ToLower

            End Select
          Next
        End With
        ' True means the type marker matched; a row without some of the fields still succeeds and
        ' leaves those properties at their current values.
        Return True
      Catch ex As Exception
        ' A failing getter or setter stops the loop, but fields assigned before the failure keep
        ' their new values.
        Return False
      End Try
    End Function

    Public Function MyClone() As TmxTimControlItem
      ' The deep copy is a full BinaryFormatter round trip through memory, so the clone gets its
      ' own copies of the fields, including a fresh lock object.
      SyncLock _thrdObj
        Try
          Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
          Dim ms As New IO.MemoryStream
          bf.Serialize(ms, Me)
          ' Rewinds the stream to the start, because after Serialize the position sits at the end
          ' and Deserialize would otherwise read nothing.
          ms.Position = 0
          Return CType(bf.Deserialize(ms), TmxTimControlItem)
        Catch ex As Exception
          ' Any serialization failure gives Nothing instead of an exception, so callers must test
          ' the result.
          Return Nothing
        End Try
      End SyncLock
    End Function

    ''' <summary>
    ''' Produces the same BinaryFormatter bytes as MyClone but returns them as Base64 text, which is
    ''' the input form accepted by Deserial(String); on failure it returns an empty string.
    ''' </summary>
    Public Function MyCloneStrB64() As String
      SyncLock _thrdObj
        Try
          Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
          Dim ms As New IO.MemoryStream
          bf.Serialize(ms, Me)
          ms.Position = 0
          Return Convert.ToBase64String(ms.ToArray())
        Catch ex As Exception
          Return String.Empty
        End Try
      End SyncLock
    End Function

    ''' <summary>
    ''' The three Deserial overloads chain string to bytes to stream, and each returns Nothing on
    ''' failure; for example, malformed Base64 makes Convert.FromBase64String throw, which this
    ''' catch turns into Nothing.
    ''' </summary>
    Public Overloads Shared Function Deserial(ByVal DataB64 As String) As TmxTimControlItem
      Try
        Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    Public Overloads Shared Function Deserial(ByVal Data As Byte()) As TmxTimControlItem
      Try
        Return Deserial(New IO.MemoryStream(Data))
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    Public Overloads Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxTimControlItem
      Try
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf.Binder = New TimControlItemBinder
        ' Resets the position so the read starts at the first byte regardless of where the caller
        ' left the stream.
        MS.Position = 0
        Return CType(bf.Deserialize(MS), TmxTimControlItem)
      Catch ex As Exception
        Return Nothing
      End Try
    End Function

    ''' <summary>Lässt beim Deserialisieren nur diese Klasse und System.Object (_thrdObj) zu.</summary>
    Private NotInheritable Class TimControlItemBinder
      Inherits System.Runtime.Serialization.SerializationBinder

      Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        ' Only the type name is compared, against each allowed type's FullName, while assemblyName
        ' is ignored.
        For Each T As Type In New Type() {GetType(TmxTimControlItem), GetType(Object)}
          If typeName = T.FullName Then Return T
        Next
        ' Any other type name stops deserialization with an exception carrying that name, which
        ' the Deserial catch turns into Nothing.
        Throw New System.Runtime.Serialization.SerializationException(typeName)
      End Function
    End Class

  End Class

End Namespace
