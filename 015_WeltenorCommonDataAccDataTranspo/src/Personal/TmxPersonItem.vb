' Holds one person record and moves it between SQL reader rows, KsDataRow field lists, JSON
' objects, and binary-serialized bytes or base-64 text. Every inbound path (constructor, reader
' columns, KsRow fields and JSON keys) assigns through the public property setters, so the same
' clamping and length limits apply whichever source fills the item. KsRow fields and reader
' columns are matched by lower-cased literal names, while JSON uses the English key constants
' declared at the top. HasDataChanged compares the RowHash held by the base class with a fresh
' SHA256 hash of the current state. Binary deserialization through Deserial is limited to the
' fixed type list in the nested PersonalBinder.
Option Explicit On
Option Strict On
'############################################################################################################################
'#Common                                                                                                                   #
'############################################################################################################################
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary

Imports ObleZa.Common.DAP
Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.DataAcc
Imports ObleZa.Common.FlagTypes
Imports ObleZa.Common.Json
Imports ObleZa.Common.Server.Data

Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.Interfaces
Imports Weltenor.Common.DataAcc.General
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.JSON
Imports Weltenor.Common.Tools.Misc

Namespace Personal

  ''' <summary>
  ''' Tagged for TLV handling as a record. It must stay Serializable because MyClone, MyCloneStrB64
  ''' and Deserial all go through BinaryFormatter, which rejects types that lack this attribute.
  ''' IDint32, RowHash, DataTime and the other Row and Data metadata used below are not declared
  ''' here; they come through TmxDbAccBase.
  ''' </summary>
  <Serializable()> <TmxCodeInfo("Jane Doe", "2010-09-06", "0.2.0", LastChangeDesc:="")> _
  <TmxHandleTlv(&H31700, KsTlvBinDataTypes.ExBinRecord)> _
  Public Class TmxPersonItem : Inherits TmxDbAccBase : Implements ITmxDbReader
    Implements IKsJsnItem
    '============================================================================================================================
    '= Constants
    '============================================================================================================================
    Public Const MyApiType As String = "TmxEmplItm"
    ''' <summary>
    ''' Format name passed to every JSON date get and set call, so the birthday, employment begin,
    ''' employment end and DataTime keys are all read and written in the same format.
    ''' </summary>
    Private Const cDteFmt As String = "ISO8601"
    ''' <summary>
    ''' These are JSON key names. The KsRow and reader side mostly uses separate literal names, so
    ''' renaming a constant usually changes only the JSON contract. The exceptions are cNmeSex,
    ''' cNmeLocked, cNmeDelete and cNmeDataTime, which are also matched as KsRow field names or
    ''' reader column names.
    ''' </summary>
    Private Const cNmeDbIdx As String = "ID"
    Private Const cNmePersNr As String = "EmplNbr"
    Private Const cNmePersID As String = "EmplID"
    ''' <summary>
    ''' JSON key under which fkNat is read and written.
    ''' </summary>
    Private Const cNmeNation As String = "Nation"
    Private Const cNmeSex As String = "Sex"
    Private Const cNmeRufNme As String = "FirstName"
    Private Const cNmeVorNme As String = "MiddleName"
    Private Const cNmeDrvNme As String = "LastName"
    Private Const cNmeTitle As String = "Title"
    Private Const cNmeGebDat As String = "Birthday"
    Private Const cNmeGebOrt As String = "Birthplace"
    Private Const cNmeGebLnd As String = "CountryOfBirth"
    Private Const cNmeGebNme As String = "BirthName"
    Private Const cNmeEintrt As String = "BeginOfEmpl"
    Private Const cNmeAusTrt As String = "EndOfEmpl"
    Private Const cNmeStpfID As String = "TaxID"
    Private Const cNmeSVNr As String = "SocialSecNbr"
    Private Const cNmeBemerk As String = "Comments"
    Private Const cNmeLocked As String = "Locked"
    Private Const cNmeDelete As String = "Deleted"
    Private Const cNmeDataTime As String = "DataTime"

    ''' <summary>
    ''' Bounds used by the three DateTime setters. A value earlier than DATEMIN is stored as DATEMIN
    ''' and a later one as DATEMAX, so stored dates always lie in this range. They are also the
    ''' field defaults, so an unset begin date reads DATEMIN and an unset end date reads DATEMAX.
    ''' </summary>
    Private Const DATEMIN As DateTime = #1/1/1900#
    Private Const DATEMAX As DateTime = #1/1/2100#
    '============================================================================================================================
    '= Locals
    '============================================================================================================================
    Private _thrdObj As Object = New Object

    ''' <summary>
    ''' The nineteen data fields carry distinct TmxGenHashHandle numbers from 1 to 19; the lock
    ''' object above carries none. String fields start as String.Empty, so a freshly constructed
    ''' item returns empty strings, not Nothing, from its getters.
    ''' </summary>
    <TmxGenHashHandle(1)> Private _PersNr As Integer
    <TmxGenHashHandle(2)> Private _PersID As String = String.Empty
    <TmxGenHashHandle(3)> Private _fkNat As Integer
    <TmxGenHashHandle(4)> Private _Sex As Integer
    <TmxGenHashHandle(5)> Private _Rufname As String = String.Empty
    <TmxGenHashHandle(6)> Private _Nachname As String = String.Empty
    <TmxGenHashHandle(7)> Private _Vornamen As String = String.Empty
    <TmxGenHashHandle(8)> Private _Titel As String = String.Empty
    <TmxGenHashHandle(9)> Private _GebDat As DateTime = DATEMIN
    <TmxGenHashHandle(10)> Private _GebOrt As String = String.Empty
    <TmxGenHashHandle(11)> Private _GebLand As String = String.Empty
    <TmxGenHashHandle(12)> Private _GebName As String = String.Empty
    <TmxGenHashHandle(13)> Private _Eintritt As DateTime = DATEMIN
    <TmxGenHashHandle(14)> Private _Austritt As DateTime = DATEMAX
    <TmxGenHashHandle(15)> Private _StPflID As String = String.Empty
    <TmxGenHashHandle(16)> Private _SvNr As String = String.Empty
    <TmxGenHashHandle(17)> Private _Bem As String = String.Empty
    <TmxGenHashHandle(18)> Private _Locked As Boolean = False
    <TmxGenHashHandle(19)> Private _Deleted As Boolean = False
    '============================================================================================================================
    '= Constructors
    '============================================================================================================================
    Public Sub New()
      ' empty, maybe later some initialisations
    End Sub
    ''' <summary>
    ''' Assigns through the PersNr setter, so a negative number passed here is stored as 0.
    ''' </summary>
    Public Sub New(ByVal xPersNr As Integer)
      MyBase.New()
      PersNr = xPersNr
    End Sub
    '============================================================================================================================
    '= Publics
    '============================================================================================================================
    '-----------------------------------------------------------------------------------------------------------------------------
    '- Public: properties
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31701, KsTlvBinDataTypes.INT32)> _
    <TmxDbData("PersNr", System.Data.SqlDbType.Int)> _
    Public Property PersNr() As Integer
      Get
        Return _PersNr
      End Get
      Set(ByVal value As Integer)
        ' Negative numbers are clamped to 0. For example, -7 stores 0, while 42 stores 42. The
        ' constructor, the reader, KsRow and JSON all land in this setter.
        If value < 0 Then value = 0
        _PersNr = value
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31702, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("PersID", System.Data.SqlDbType.NVarChar)> _
    Public Property PersID() As String
      Get
        Return _PersID
      End Get
      Set(ByVal value As String)
        ' The second argument to TmxTools.StringTrim is this field's limit, here 16. The other
        ' string properties pass 24, 48, 64 or 128, and Bem is the only one that passes no limit.
        _PersID = TmxTools.StringTrim(value, 16)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31703, KsTlvBinDataTypes.INT32)> _
    <TmxDbData("fkNat", System.Data.SqlDbType.Int)> _
    Public Property fkNat() As Integer
      Get
        Return _fkNat
      End Get
      Set(ByVal value As Integer)
        _fkNat = value
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31704, KsTlvBinDataTypes.INT32)> _
    <TmxDbData("Sex", System.Data.SqlDbType.Int)> _
    Public Property Sex() As Integer
      Get
        Return _Sex
      End Get
      Set(ByVal value As Integer)
        ' Only 0 to 3 are kept. Anything else, for example 5 or -1, becomes 0, so 0 is both a
        ' valid value and the fallback for out-of-range input.
        If value < 0 Or value > 3 Then _Sex = 0 Else _Sex = value
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31705, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("Rufname", System.Data.SqlDbType.NVarChar)> _
    Public Property Rufname() As String
      Get
        Return _Rufname
      End Get
      Set(ByVal value As String)
        ' Limit 24 here, against 64 for Nachname and 128 for Vornamen.
        _Rufname = TmxTools.StringTrim(value, 24)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31706, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("Nachname", System.Data.SqlDbType.NVarChar)> _
    Public Property Nachname() As String
      Get
        Return _Nachname
      End Get
      Set(ByVal value As String)
        _Nachname = TmxTools.StringTrim(value, 64)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31707, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("Vornamen", System.Data.SqlDbType.NVarChar)> _
    Public Property Vornamen() As String
      Get
        Return _Vornamen
      End Get
      Set(ByVal value As String)
        _Vornamen = TmxTools.StringTrim(value, 128)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31708, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("Titel", System.Data.SqlDbType.NVarChar)> _
    Public Property Titel() As String
      Get
        Return _Titel
      End Get
      Set(ByVal value As String)
        _Titel = TmxTools.StringTrim(value, 64)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31709, KsTlvBinDataTypes.DateTimeStr)> _
    <TmxDbData("GebDat", System.Data.SqlDbType.DateTime)> _
    Public Property GebDat() As DateTime
      Get
        Return _GebDat
      End Get
      Set(ByVal value As DateTime)
        ' Clamps into DATEMIN..DATEMAX. The same Select shape repeats in Eintritt and Austritt, so
        ' changing the range means changing the two constants rather than these setters.
        Select Case value
          Case Is < DATEMIN : _GebDat = DATEMIN
          Case Is > DATEMAX : _GebDat = DATEMAX
          Case Else : _GebDat = value
        End Select
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H3170A, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("GebOrt", System.Data.SqlDbType.NVarChar)> _
    Public Property GebOrt() As String
      Get
        Return _GebOrt
      End Get
      Set(ByVal value As String)
        _GebOrt = TmxTools.StringTrim(value, 64)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H3170B, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("GebLand", System.Data.SqlDbType.NVarChar)> _
    Public Property GebLand() As String
      Get
        Return _GebLand
      End Get
      Set(ByVal value As String)
        _GebLand = TmxTools.StringTrim(value, 64)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H3170C, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("GebName", System.Data.SqlDbType.NVarChar)> _
    Public Property GebName() As String
      Get
        Return _GebName
      End Get
      Set(ByVal value As String)
        _GebName = TmxTools.StringTrim(value, 64)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H3170D, KsTlvBinDataTypes.DateTimeStr)> _
    <TmxDbData("Eintritt", System.Data.SqlDbType.DateTime)> _
    Public Property Eintritt() As DateTime
      Get
        Return _Eintritt
      End Get
      Set(ByVal value As DateTime)
        Select Case value
          Case Is < DATEMIN : _Eintritt = DATEMIN
          Case Is > DATEMAX : _Eintritt = DATEMAX
          Case Else : _Eintritt = value
        End Select
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H3170E, KsTlvBinDataTypes.DateTimeStr)> _
    <TmxDbData("Austritt", System.Data.SqlDbType.DateTime)> _
    Public Property Austritt() As DateTime
      Get
        Return _Austritt
      End Get
      Set(ByVal value As DateTime)
        ' Each date is clamped on its own; this setter does not compare Austritt with Eintritt.
        Select Case value
          Case Is < DATEMIN : _Austritt = DATEMIN
          Case Is > DATEMAX : _Austritt = DATEMAX
          Case Else : _Austritt = value
        End Select
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H3170F, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("StPflID", System.Data.SqlDbType.NVarChar)> _
    Public Property StPflID() As String
      Get
        Return _StPflID
      End Get
      Set(ByVal value As String)
        ' StPflID and SvNr both pass a limit of 48.
        _StPflID = TmxTools.StringTrim(value, 48)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31710, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("SvNr", System.Data.SqlDbType.NVarChar)> _
    Public Property SvNr() As String
      Get
        Return _SvNr
      End Get
      Set(ByVal value As String)
        _SvNr = TmxTools.StringTrim(value, 48)
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31711, KsTlvBinDataTypes.ASCII1Str)> _
    <TmxDbData("Bem", System.Data.SqlDbType.NVarChar)> _
    Public Property Bem() As String
      Get
        Return _Bem
      End Get
      Set(ByVal Value As String)
        ' Concatenating with String.Empty turns Nothing into an empty string before Trim runs, so
        ' this setter accepts Nothing. Leading and trailing whitespace is removed, but the length
        ' is not limited.
        _Bem = (String.Empty & Value).Trim
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31712, KsTlvBinDataTypes.ExBool)> _
    <TmxDbData("Locked", System.Data.SqlDbType.Bit)> _
    Public Property IsLocked() As Boolean
      Get
        Return _Locked
      End Get
      Set(ByVal Value As Boolean)
        _Locked = Value
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    <TmxHandleTlv(&H31713, KsTlvBinDataTypes.ExBool)> _
    <TmxDbData("Deleted", System.Data.SqlDbType.Bit)> _
    Public Property IsDeleted() As Boolean
      Get
        Return _Deleted
      End Get
      Set(ByVal Value As Boolean)
        _Deleted = Value
      End Set
    End Property
    '-----------------------------------------------------------------------------------------------------------------------------
    '- Public: functions
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function GetRowHashCode() As String
      ' Returns the base-64 text of an SHA256 hash that TmxDataAccHashing computes over this
      ' instance. HasDataChanged compares against this value, so a stored RowHash only matches if
      ' it was produced with the same hash type.
      Return TmxDataAccHashing.GetTmxHashB64(Me, TmxHashTypes.SHA256)
    End Function
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function HasDataChanged() As Boolean
      ' True when the RowHash held by the base differs from a hash of the current state. That
      ' RowHash can come, for example, from the RowHash column read in FromDataReader.
      Return Not RowHash.Equals(GetRowHashCode)
    End Function
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function GetKsRowData(ByRef KsRow As KsDataRow) As Boolean
      ' Both a refusal from the base and any exception while adding fields end as False.
      Try
        ' if true, we have to set the member for later working with it
        If MyBase.GetKsRowData(KsRow) Then
          With KsRow
            ' These field names must match the lower-cased Case labels in SetKsRowData, which
            ' reads them back. Sex, Locked and Deleted use the shared constants; the others use
            ' literals.
            .AddField("PersNr", PersNr)
            .AddField("PersID", PersID)
            .AddField("fkNat", fkNat)
            .AddField(cNmeSex, Sex)
            .AddField("Rufname", Rufname)
            .AddField("Nachname", Nachname)
            .AddField("Vornamen", Vornamen)
            .AddField("Titel", Titel)
            .AddField("GebDat", GebDat)
            .AddField("GebOrt", GebOrt)
            .AddField("GebLand", GebLand)
            .AddField("GebName", GebName)
            .AddField("Eintritt", Eintritt)
            .AddField("Austritt", Austritt)
            .AddField("StPflID", StPflID)
            .AddField("SvNr", SvNr)
            .AddField("Bem", Bem)
            .AddField(cNmeLocked, IsLocked)
            .AddField(cNmeDelete, IsDeleted)
          End With
          Return True
        Else
          ' here leave, if KsRow has a different ObjName
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
    End Function
    '-----------------------------------------------------------------------------------------------------------------------------
    Public Overrides Function SetKsRowData(ByVal KsRow As ObleZa.Common.Server.Data.KsDataRow) As Boolean
      Try
        ' if true, we have to set the member for later working with it
        If MyBase.SetKsRowData(KsRow) Then
          With KsRow
            Dim strLowName As String

            ' Walks field indexes 1 through FieldCount and dispatches on the lower-cased field
            ' name. Name matching is therefore case-insensitive, field order does not matter, and
            ' unknown names fall to Case Else and are ignored.
            For idx As Integer = 1 To KsRow.FieldCount
              strLowName = .GetNameOfField(idx).ToLower
              Select Case strLowName
                Case ("IDint32").ToLower : IDint32 = .Field(idx).GetInt32
                ' Values pass through the property setters, so clamping and length limits apply on
                ' load exactly as on direct assignment.
                Case ("PersNr").ToLower : PersNr = .Field(idx).GetInt32
                Case ("PersID").ToLower : PersID = .Field(idx).GetString
                Case ("fkNat").ToLower : fkNat = .Field(idx).GetInt32
                Case cNmeSex.ToLower : Sex = .Field(idx).GetInt32
                Case ("Rufname").ToLower : Rufname = .Field(idx).GetString
                Case ("Nachname").ToLower : Nachname = .Field(idx).GetString
                Case ("Vornamen").ToLower : Vornamen = .Field(idx).GetString
                Case ("Titel").ToLower : Titel = .Field(idx).GetString
                Case ("GebDat").ToLower : GebDat = .Field(idx).GetDateTime
                Case ("GebOrt").ToLower : GebOrt = .Field(idx).GetString
                Case ("GebLand").ToLower : GebLand = .Field(idx).GetString
                Case ("GebName").ToLower : GebName = .Field(idx).GetString
                Case ("Eintritt").ToLower : Eintritt = .Field(idx).GetDateTime
                Case ("Austritt").ToLower : Austritt = .Field(idx).GetDateTime
                Case ("StPflID").ToLower : StPflID = .Field(idx).GetString
                Case ("SvNr").ToLower : SvNr = .Field(idx).GetString
                Case ("Bem").ToLower : Bem = .Field(idx).GetString
                Case cNmeLocked.ToLower : IsLocked = .Field(idx).GetBoolean
                Case cNmeDelete.ToLower : IsDeleted = .Field(idx).GetBoolean
                Case Else
                  ' here could be handled additional values, db-fields, etc.
              End Select
            Next
          End With
          ' Returns True even when the row carried none of the known names. Only a base refusal or
          ' an exception gives False.
          Return True
        Else
          ' here leave, if KsRow has a different ObjName
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function MyClone() As TmxPersonItem
      ' Locking _thrdObj keeps two MyClone or MyCloneStrB64 calls on the same instance from
      ' serializing it at the same time. The property setters take no lock, so it does not stop
      ' concurrent changes.
      SyncLock _thrdObj
        Try
          ' Builds the copy by serializing the whole object graph into memory and reading it back.
          ' Deserial sets a PersonalBinder before deserializing; this method does not.
          Dim BinFormatter As New BinaryFormatter
          Dim mStream As New MemoryStream
          BinFormatter.Serialize(mStream, Me)
          ' Rewinding is needed because Deserialize reads from the current position, which is the
          ' end of the stream right after Serialize.
          mStream.Position = 0
          Return CType(BinFormatter.Deserialize(mStream), TmxPersonItem)
        Catch ex As System.Exception
          ' Any serialization failure yields Nothing, so callers have to check the result.
          Return Nothing
        End Try
      End SyncLock
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function MyCloneStrB64() As String
      SyncLock _thrdObj
        Try
          Dim BinFormatter As New BinaryFormatter
          Dim mStream As New MemoryStream
          BinFormatter.Serialize(mStream, Me)
          mStream.Position = 0
          ' ToArray returns the whole buffer whatever the Position is. The resulting text is the
          ' input format of Deserial(String).
          Return Convert.ToBase64String(mStream.ToArray)
        Catch ex As System.Exception
          ' Failure yields String.Empty instead of an exception.
          Return String.Empty
        End Try
      End SyncLock
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxPersonItem
      Try
        ' Decodes base-64 and hands the bytes to the byte-array overload. Malformed text raises
        ' FormatException, which is caught here and returned as Nothing.
        Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
      Catch ex As System.Exception
        Return Nothing
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Shared Function Deserial(ByVal Data() As Byte) As TmxPersonItem
      Try
        ' Wraps the bytes in a stream for the stream overload. A Nothing array throws inside this
        ' Try and also results in Nothing.
        Return Deserial(New MemoryStream(Data))
      Catch ex As System.Exception
        Return Nothing
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxPersonItem
      Try
        Dim BinFormatter As New BinaryFormatter
        ' The binder limits which type names may be materialized. Any other name throws in
        ' BindToType and ends as Nothing here.
        BinFormatter.Binder = New PersonalBinder
        ' Resetting Position lets a caller pass a stream it has just written without rewinding it
        ' first.
        MS.Position = 0
        Return CType(BinFormatter.Deserialize(MS), TmxPersonItem)
      Catch ex As System.Exception
        Return Nothing
      End Try
    End Function
    ' #########################################################################################################################
    ' Interfaces:
    ' #########################################################################################################################
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function FromDataReader(Reader As System.Data.SqlClient.SqlDataReader) As Boolean Implements ITmxDbReader.FromDataReader
      ' The result starts as True and only the Catch turns it to False. A reader that has none of
      ' the expected columns therefore still reports success.
      Try
        FromDataReader = True
        With Reader
          Dim strLowName As String
          ' Columns are matched by lower-cased name, so column order and casing in the query do
          ' not matter, and extra columns are skipped.
          For idx As Integer = 0 To .FieldCount - 1
            strLowName = .GetName(idx).ToLower
            Select Case strLowName
              Case ("IDint32").ToLower : IDint32 = .GetInt32(idx)
              Case ("PersNr").ToLower : PersNr = .GetInt32(idx)
              ' The typed SqlDataReader getters throw when a column holds NULL. The Catch then
              ' returns False, but the columns read before that point stay assigned.
              Case ("PersID").ToLower : PersID = .GetString(idx)
              Case ("fkNat").ToLower : fkNat = .GetInt32(idx)
              Case cNmeSex.ToLower : Sex = .GetInt32(idx)
              Case ("Rufname").ToLower : Rufname = .GetString(idx)
              Case ("Nachname").ToLower : Nachname = .GetString(idx)
              Case ("Vornamen").ToLower : Vornamen = .GetString(idx)
              Case ("Titel").ToLower : Titel = .GetString(idx)
              Case ("GebDat").ToLower : GebDat = .GetDateTime(idx)
              Case ("GebOrt").ToLower : GebOrt = .GetString(idx)
              Case ("GebLand").ToLower : GebLand = .GetString(idx)
              Case ("GebName").ToLower : GebName = .GetString(idx)
              Case ("Eintritt").ToLower : Eintritt = .GetDateTime(idx)
              Case ("Austritt").ToLower : Austritt = .GetDateTime(idx)
              Case ("StPflId").ToLower : StPflID = .GetString(idx)
              Case ("SvNr").ToLower : SvNr = .GetString(idx)
              Case ("Bem").ToLower : Bem = .GetString(idx)
              Case cNmeLocked.ToLower : IsLocked = .GetBoolean(idx)
              Case cNmeDelete.ToLower : IsDeleted = .GetBoolean(idx)
              ' Besides the person fields, the base-class row metadata is loaded here. This
              ' includes RowHash, which HasDataChanged later compares against.
              Case ("RowHash").ToLower : RowHash = .GetString(idx)
              Case ("RowState").ToLower : RowState = .GetInt32(idx)
              Case ("RowUser").ToLower : RowUser = .GetInt32(idx)
              Case ("RowComp").ToLower : RowComp = .GetString(idx)
              Case ("RowProg").ToLower : RowProg = .GetString(idx)
              Case ("RowTime").ToLower : RowTime = .GetDateTime(idx)
              Case ("DataUser").ToLower : DataUser = .GetInt32(idx)
              Case ("DataComp").ToLower : DataComp = .GetString(idx)
              Case ("DataProg").ToLower : DataProg = .GetString(idx)
              ' The DataTime column is matched through the same constant that serves as the JSON
              ' key.
              Case (cNmeDataTime).ToLower : DataTime = .GetDateTime(idx)
              Case Else
            End Select
          Next
        End With
      Catch ex As Exception
        Return False
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function FromJsonText(JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
      ' Parses the text into a fresh KsJsnObject and applies it only when the parse succeeds. A
      ' parse failure returns False without assigning any field.
      Try
        Dim clsJsnObj As New ObleZa.Common.Json.KsJsnObject
        If clsJsnObj.FromJson(JsnText) Then
          Return SetItemDataFromJsnObj(clsJsnObj)
        Else
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
      Try
        SetItemDataFromJsnObj = True
        ' The cast means only a KsJsnObject is accepted. Another IKsJsnConvert implementation
        ' raises InvalidCastException, which is caught and returned as False.
        Dim clsJsnObj As KsJsnObject = CType(JsnObj, KsJsnObject)
        Dim clsJsnHdl As New TmxJsonObjHandler
        ' Each lookup result is assigned into objBool.BoolVal, and the final BoolVal is returned.
        ' How these results combine is decided by the FlgBoolean settings: it starts as True with
        ' TriggerTrue set to False.
        Dim objBool As New FlgBoolean(True) With {.TriggerTrue = False}
        With clsJsnHdl
          ' The "ID" key feeds IDint32, the database index inherited from the base.
          objBool.BoolVal = .GetValOfObjInt32(clsJsnObj, cNmeDbIdx, IDint32)
          objBool.BoolVal = .GetValOfObjInt32(clsJsnObj, cNmePersNr, PersNr)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmePersID, PersID)
          objBool.BoolVal = .GetValOfObjInt32(clsJsnObj, cNmeNation, fkNat)
          objBool.BoolVal = .GetValOfObjInt32(clsJsnObj, cNmeSex, Sex)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeRufNme, Rufname)
          ' Vornamen is read from the MiddleName key and Nachname from LastName, while FirstName
          ' feeds Rufname.
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeVorNme, Vornamen)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeDrvNme, Nachname)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeTitle, Titel)
          objBool.BoolVal = .GetValOfObjDate(clsJsnObj, cNmeGebDat, cDteFmt, GebDat)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeGebOrt, GebOrt)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeGebLnd, GebLand)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeGebNme, GebName)
          objBool.BoolVal = .GetValOfObjDate(clsJsnObj, cNmeEintrt, cDteFmt, Eintritt)
          objBool.BoolVal = .GetValOfObjDate(clsJsnObj, cNmeAusTrt, cDteFmt, Austritt)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeStpfID, StPflID)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeSVNr, SvNr)
          objBool.BoolVal = .GetValOfObjString(clsJsnObj, cNmeBemerk, Bem)
          objBool.BoolVal = .GetValOfObjBool(clsJsnObj, cNmeLocked, IsLocked)
          objBool.BoolVal = .GetValOfObjBool(clsJsnObj, cNmeDelete, IsDeleted)
          ' DataTime is the only base-class metadata value carried in JSON.
          objBool.BoolVal = .GetValOfObjDate(clsJsnObj, cNmeDataTime, cDteFmt, DataTime)
        End With
        Return objBool.BoolVal
      Catch ex As Exception
        Return False
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
      Try
        SetJsnObjFromItemData = True
        ' Values are written into a new object, not into the one passed in. The caller's reference
        ' is replaced only after every value has been attempted.
        Dim clsJsnObj As New ObleZa.Common.Json.KsJsnObject
        Dim clsJsnHdl As New TmxJsonObjHandler
        Dim objBool As New FlgBoolean(True) With {.TriggerTrue = False}
        With clsJsnHdl
          ' Keys and order mirror SetItemDataFromJsnObj, so output from this method can be read
          ' back by that method.
          objBool.BoolVal = .SetValOfObjInt32(clsJsnObj, cNmeDbIdx, IDint32)
          objBool.BoolVal = .SetValOfObjInt32(clsJsnObj, cNmePersNr, PersNr)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmePersID, PersID)
          objBool.BoolVal = .SetValOfObjInt32(clsJsnObj, cNmeNation, fkNat)
          objBool.BoolVal = .SetValOfObjInt32(clsJsnObj, cNmeSex, Sex)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeRufNme, Rufname)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeVorNme, Vornamen)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeDrvNme, Nachname)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeTitle, Titel)
          objBool.BoolVal = .SetValOfObjDate(clsJsnObj, cNmeGebDat, cDteFmt, GebDat)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeGebOrt, GebOrt)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeGebLnd, GebLand)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeGebNme, GebName)
          objBool.BoolVal = .SetValOfObjDate(clsJsnObj, cNmeEintrt, cDteFmt, Eintritt)
          objBool.BoolVal = .SetValOfObjDate(clsJsnObj, cNmeAusTrt, cDteFmt, Austritt)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeStpfID, StPflID)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeSVNr, SvNr)
          objBool.BoolVal = .SetValOfObjString(clsJsnObj, cNmeBemerk, Bem)
          objBool.BoolVal = .SetValOfObjBool(clsJsnObj, cNmeLocked, IsLocked)
          objBool.BoolVal = .SetValOfObjBool(clsJsnObj, cNmeDelete, IsDeleted)
          objBool.BoolVal = .SetValOfObjDate(clsJsnObj, cNmeDataTime, cDteFmt, DataTime)
        End With
        ' Only a True flag hands the built object out. Otherwise the caller gets Nothing, so no
        ' partly filled object escapes.
        If objBool.BoolVal Then
          JsnObj = clsJsnObj
        Else
          JsnObj = Nothing
        End If
        Return objBool.BoolVal
      Catch ex As Exception
        ' On an exception the ByRef argument is cleared as well.
        JsnObj = Nothing
        Return False
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    '- Encapsulations around Json:

    '----------------------------------------------------------------------------------------------------------------------------
    Function ToJsonText(ByRef JsnText As String, WithFormat As Boolean) As Boolean Implements ObleZa.Common.Json.IKsJsnItem.ToJsonText
      Try
        Dim JsnObj As IKsJsnConvert = Nothing
        ' Builds the JSON object first and serializes it only if that succeeds. When it fails,
        ' JsnText keeps whatever the caller passed in; only an exception empties it.
        If SetJsnObjFromItemData(JsnObj) Then Return JsnObj.ToJson(JsnText, WithFormat) Else Return False
      Catch ex As System.Exception
        JsnText = String.Empty
        Return False
      End Try
    End Function
    '----------------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Used by the Deserial of the Personal classes listed below (items and their collections): only these
    ''' classes, the TLV string and boolean fields (and their arrays) of the address and communication items, the
    ''' ArrayList inside CollectionBase and System.Object may be read; any other type throws.
    ''' </summary>
    Friend NotInheritable Class PersonalBinder
      Inherits Runtime.Serialization.SerializationBinder

      ''' <summary>
      ''' Only typeName is compared with each listed type's FullName, and assemblyName is not used.
      ''' A listed full name is therefore bound to the type in this list whatever assembly the
      ''' stream names.
      ''' </summary>
      Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
        ' The array is rebuilt on every call. Any further class that appears in these serialized
        ' graphs has to be added here, or Deserial returns Nothing for such data.
        For Each T As Type In New Type() {GetType(TmxPersonItem), GetType(QuavitoPersonCol), GetType(QuavitoAddressItem), _
                                          GetType(TmxAddressItemCol), GetType(TmxCommItem), GetType(KsTlvBinUCStr), _
                                          GetType(KsTlvBinUCStr()), GetType(KsTlvBinBoolean), GetType(KsTlvBinBoolean()), _
                                          GetType(ArrayList), GetType(Object), GetType(QuavitoPersonAddData01), _
                                          GetType(TmxPersonAddData01Col), GetType(TmxCommItemCol), GetType(TmxCommentItem), _
                                          GetType(TmxCommentItemCol), GetType(TmxDbUserItem)}
          If typeName = T.FullName Then Return T
        Next
        ' The exception message is the rejected type name. Deserial catches it and returns
        ' Nothing.
        Throw New Runtime.Serialization.SerializationException(typeName)
      End Function
    End Class
    '----------------------------------------------------------------------------------------------------------------------------

  End Class

End Namespace
