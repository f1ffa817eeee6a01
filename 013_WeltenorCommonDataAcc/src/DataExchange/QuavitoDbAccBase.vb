' Holds the bookkeeping values shared by network-fed database records: ID, version, hash, state,
' the row and data user, comp, prog and time, the row action and the parent ID. It moves them
' between an object, a KsDataRow and another instance. Attributes on the members give TLV tags and
' types and, for most, a database column. QuavitoDataAccHashing reads the QuavitoGenHashHandle
' mark on _ChildOf. IDs are kept as UInt32 but exchanged with rows as Int32 by reinterpreting the
' same 32 bits. Derived classes supply GetRowHashCode and HasDataChanged and can build them on the
' protected SHA-1 helpers, which return Base64 text.
Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.DAP.TlvBinary
Imports WeltenorCom.Quavito00.Common
Imports Weltenor.Common.Tools.Static
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.DataAcc.General


Namespace DataExchange

   ''' <summary>Grundlage für alle Datenobjekte, die auf die Datenbank zugreifen und deren Rohdaten aus dem Netzwerk stammen.</summary>
   ''' <remarks>Diese Klasse stellt die Schnittstelle zur Hashcode-Erstellung bereit.</remarks>
   ''' <revisionHistory>
   ''' <revision date="2009-12-15" version="0.9.8">TagIDs umgestellt von Int32 auf UInt32</revision>
   ''' </revisionHistory>
   <Serializable(), QuavitoCodeInfo("Jan Beispiel", "2009-12-15", "0.9.8", LastChangeDesc:="TagIDs umgestellt")>
   Public MustInherit Class QuavitoDbAccBase

      ''' <summary>
      ''' Row ID kept unsigned; IDint32 exposes the same 32 bits as a signed value for the database
      ''' column and KsDataRow fields.
      ''' </summary>
      Private _GtRowID As UInt32
      ''' <summary>
      ''' Being Protected, this field is returned by GetFields on a derived type, so the hashing
      ''' code's second tier picks it up with sequence number 0. No derived member may reuse 0,
      ''' since a duplicate number makes the dictionary insert there throw.
      ''' </summary>
      <QuavitoNonHandleTlv()>
      <QuavitoGenHashHandle(0)>
      Protected _ChildOf As UInt32
      Private _IntRowVers As Integer
      Private _StrRowHash As String
      Private _IntRowState As Integer
      Private _IntRowUser As Integer
      Private _StrRowComp As String
      Private _StrRowProg As String
      Private _DteRowTime As Date
      Private _IntDataUser As Integer
      Private _StrDataComp As String
      Private _StrDataProg As String
      Private _DteDataTime As Date
      ''' <summary>
      ''' The TLV tag for the row action sits on this backing field, not on the RowAction property.
      ''' </summary>
      <QuavitoHandleTlv(196621, KsTlvBinDataTypes.Int32)>
      Protected _IntRowAction As Integer

      <QuavitoHandleTlv(196609, KsTlvBinDataTypes.UInt32)>
      Public Property ID() As UInt32
         Get
            Return _GtRowID
         End Get
         Set(ByVal value As UInt32)
            _GtRowID = value
         End Set
      End Property

      <QuavitoHandleTlv(196610, KsTlvBinDataTypes.Int32), QuavitoDbData("RowVers", System.Data.SqlDbType.Int)>
      Public Property RowVersion() As Integer
         Get
            Return _IntRowVers
         End Get
         Set(ByVal value As Integer)
            _IntRowVers = value
         End Set
      End Property

      <QuavitoHandleTlv(196611, KsTlvBinDataTypes.String), QuavitoDbData("RowHash", System.Data.SqlDbType.NVarChar)>
      Public Property RowHash() As String
         Get
            Return _StrRowHash
         End Get
         Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "", so after any set the field
            ' never holds Nothing; a field that was never set still starts as Nothing. The other
            ' string setters follow the same rule.
            _StrRowHash = String.Empty & value
         End Set
      End Property

      <QuavitoHandleTlv(196612, KsTlvBinDataTypes.Int32), QuavitoDbData("RowState", System.Data.SqlDbType.Int)>
      Public Property RowState() As Integer
         Get
            Return _IntRowState
         End Get
         Set(ByVal value As Integer)
            _IntRowState = value
         End Set
      End Property

      <QuavitoHandleTlv(196613, KsTlvBinDataTypes.Int32), QuavitoDbData("RowUser", System.Data.SqlDbType.Int)>
      Public Property RowUser() As Integer
         Get
            Return _IntRowUser
         End Get
         Set(ByVal value As Integer)
            _IntRowUser = value
         End Set
      End Property

      <QuavitoHandleTlv(196614, KsTlvBinDataTypes.String), QuavitoDbData("RowComp", System.Data.SqlDbType.NVarChar)>
      Public Property RowComp() As String
         Get
            Return _StrRowComp
         End Get
         Set(ByVal value As String)
            _StrRowComp = String.Empty & value
         End Set
      End Property

      <QuavitoHandleTlv(196615, KsTlvBinDataTypes.String), QuavitoDbData("RowProg", System.Data.SqlDbType.NVarChar)>
      Public Property RowProg() As String
         Get
            Return _StrRowProg
         End Get
         Set(ByVal value As String)
            _StrRowProg = String.Empty & value
         End Set
      End Property

      <QuavitoHandleTlv(196616, KsTlvBinDataTypes.DateTime), QuavitoDbData("RowTime", System.Data.SqlDbType.DateTime)>
      Public Property RowTime() As Date
         Get
            Return _DteRowTime
         End Get
         Set(ByVal value As Date)
            _DteRowTime = value
         End Set
      End Property

      <QuavitoHandleTlv(196617, KsTlvBinDataTypes.Int32), QuavitoDbData("DataUser", System.Data.SqlDbType.Int)>
      Public Property DataUser() As Integer
         Get
            Return _IntDataUser
         End Get
         Set(ByVal value As Integer)
            _IntDataUser = value
         End Set
      End Property

      <QuavitoHandleTlv(196618, KsTlvBinDataTypes.String), QuavitoDbData("DataComp", System.Data.SqlDbType.NVarChar)>
      Public Property DataComp() As String
         Get
            Return _StrDataComp
         End Get
         Set(ByVal value As String)
            _StrDataComp = String.Empty & value
         End Set
      End Property

      <QuavitoHandleTlv(196619, KsTlvBinDataTypes.String), QuavitoDbData("DataProg", System.Data.SqlDbType.NVarChar)>
      Public Property DataProg() As String
         Get
            Return _StrDataProg
         End Get
         Set(ByVal value As String)
            _StrDataProg = String.Empty & value
         End Set
      End Property

      <QuavitoHandleTlv(196620, KsTlvBinDataTypes.DateTime), QuavitoDbData("DataTime", System.Data.SqlDbType.DateTime)>
      Public Property DataTime() As Date
         Get
            Return _DteDataTime
         End Get
         Set(ByVal value As Date)
            _DteDataTime = value
         End Set
      End Property

      ''' <summary>
      ''' The value is stored as Integer, and the enum conversion in both directions has no range
      ''' check, so values outside QuavitoRowAction pass through unchanged.
      ''' </summary>
      Public Property RowAction() As QuavitoRowAction
         Get
            Return _IntRowAction
         End Get
         Set(ByVal value As QuavitoRowAction)
            _IntRowAction = value
         End Set
      End Property

      <QuavitoHandleTlv(196622, KsTlvBinDataTypes.UInt32)>
      Public Property ChildOf() As UInt32
         Get
            Return _ChildOf
         End Get
         Set(ByVal value As UInt32)
            _ChildOf = value
         End Set
      End Property

      ''' <summary>
      ''' Maps to database column RowID as Int. Example: _GtRowID 4294967295 reads as -1 and
      ''' 2147483648 as -2147483648, and setting -1 stores 4294967295. Both directions use the same
      ''' machine byte order, so the round trip is exact.
      ''' </summary>
      <QuavitoDbData("IDint32", "RowID", System.Data.SqlDbType.Int)> _
      Public Property IDint32() As Integer
         Get
            Dim BytesOri() As Byte = BitConverter.GetBytes(_GtRowID)
            Return BitConverter.ToInt32(BytesOri, 0)
         End Get
         Set(ByVal value As Integer)
            Dim BytesOri() As Byte = BitConverter.GetBytes(value)
            _GtRowID = BitConverter.ToUInt32(BytesOri, 0)
         End Set
      End Property

      ''' <summary>
      ''' Same bit reinterpretation for the parent ID, e.g. -1 stores 4294967295; this property
      ''' carries no TLV or database attribute.
      ''' </summary>
      Public Property ChildOfInt32() As Integer
         Get
            Dim BytesOri() As Byte = BitConverter.GetBytes(_ChildOf)
            Return BitConverter.ToInt32(BytesOri, 0)
         End Get
         Set(ByVal value As Integer)
            Dim BytesOri() As Byte = BitConverter.GetBytes(value)
            _ChildOf = BitConverter.ToUInt32(BytesOri, 0)
         End Set
      End Property

      ''' <summary>
      ''' Copies the bookkeeping values into NewObj through its setters, so strings that are Nothing
      ''' here arrive as "". RowState and ChildOf are not copied. Returns False if anything throws,
      ''' for instance when NewObj is Nothing; values assigned before the failure stay set.
      ''' </summary>
      Public Function SetBaseData(ByRef NewObj As QuavitoDbAccBase) As Boolean
         Try
            SetBaseData = True
            With NewObj
               .ID = _GtRowID
               .RowVersion = _IntRowVers
               .RowHash = _StrRowHash
               .RowUser = _IntRowUser
               .RowComp = _StrRowComp
               .RowProg = _StrRowProg
               .RowTime = _DteRowTime
               .DataUser = _IntDataUser
               .DataComp = _StrDataComp
               .DataProg = _StrDataProg
               .DataTime = _DteDataTime
               .RowAction = _IntRowAction
            End With
         Catch ex As Exception
            SetBaseData = False
         End Try
      End Function

      ''' <summary>
      ''' Reads bookkeeping values out of a row by field name. GetKsRowData writes the same names,
      ''' so the two round-trip everything except RowVersion, RowAction and ChildOf.
      ''' </summary>
      Public Overridable Function SetKsRowData(ByVal KsRow As KsDataRow) As Boolean
         Try
            With KsRow
               ' Field indexes run from 1 to FieldCount inclusive. Names are compared in lower
               ' case, so "ROWHASH" and "rowhash" both match. Unknown names are skipped, and if a
               ' name appears twice the later field wins.
               For lfdNr As Integer = 1 To .FieldCount
                  Select Case .GetNameOfField(lfdNr).ToLower
                     ' Both "IdInt32" and "Id" set the ID through IDint32, so a stored -1 becomes
                     ' 4294967295.
                     Case "IdInt32".ToLower, "Id".ToLower
                        Me.IDint32 = .Field(lfdNr).GetInt32
                     Case "RowHash".ToLower
                        Me.RowHash = .Field(lfdNr).GetString
                     Case "RowState".ToLower
                        Me.RowState = .Field(lfdNr).GetInt32
                     Case "RowUser".ToLower
                        Me.RowUser = .Field(lfdNr).GetInt32
                     Case "RowComp".ToLower
                        Me.RowComp = .Field(lfdNr).GetString
                     Case "RowProg".ToLower
                        Me.RowProg = .Field(lfdNr).GetString
                     Case "RowTime".ToLower
                        Me.RowTime = .Field(lfdNr).GetDateTime
                     Case "DataUser".ToLower
                        Me.DataUser = .Field(lfdNr).GetInt32
                     Case "DataComp".ToLower
                        Me.DataComp = .Field(lfdNr).GetString
                     Case "DataProg".ToLower
                        Me.DataProg = .Field(lfdNr).GetString
                     Case "DataTime".ToLower
                        Me.DataTime = .Field(lfdNr).GetDateTime
                  End Select
               Next
            End With
            ' Reached only after every field has been read. On an exception, such as a Nothing
            ' field name failing ToLower, the values already assigned remain and False is
            ' returned.
            SetKsRowData = True
         Catch ex As Exception
            SetKsRowData = False
         End Try
      End Function

      ''' <summary>
      ''' Appends the eleven bookkeeping fields to KsRow, creating a new row when it is Nothing;
      ''' ByRef lets the caller receive that new row.
      ''' </summary>
      Public Overridable Function GetKsRowData(ByRef KsRow As KsDataRow) As Boolean
         Try
            If KsRow Is Nothing Then KsRow = New KsDataRow
            With KsRow
               ' Written as the signed IDint32 value under the name "ID", which SetKsRowData
               ' accepts.
               .AddField("ID", Me.IDint32)
               .AddField("RowHash", Me.RowHash)
               .AddField("RowState", Me.RowState)
               .AddField("RowUser", Me.RowUser)
               .AddField("RowComp", Me.RowComp)
               .AddField("RowProg", Me.RowProg)
               .AddField("RowTime", Me.RowTime)
               .AddField("DataUser", Me.DataUser)
               .AddField("DataComp", Me.DataComp)
               .AddField("DataProg", Me.DataProg)
               .AddField("DataTime", Me.DataTime)
            End With
            GetKsRowData = True
         Catch ex As Exception
            GetKsRowData = False
         End Try
      End Function

      ''' <summary>
      ''' SHA-1 gives a 20-byte digest, so a successful result is a 28-character Base64 string
      ''' ending in one "=". If Data is Nothing, ComputeHash throws, IsOK becomes False and "" is
      ''' returned.
      ''' </summary>
      Protected Function GetRowSetHashCode(ByVal Data() As Byte, ByRef IsOK As Boolean) As String
         IsOK = True
         Try
            Using cryptProvider As New System.Security.Cryptography.SHA1CryptoServiceProvider()
               Dim hash() As Byte = cryptProvider.ComputeHash(Data)
               Return Convert.ToBase64String(hash)
            End Using
         Catch ex As Exception
            IsOK = False
            Return ""
         End Try
      End Function

      Protected Function GetRowSetHashCode(ByVal Data As String, ByRef IsOK As Boolean) As String
         IsOK = True
         Try
            Dim mUni As New System.Text.UnicodeEncoding()
            ' UnicodeEncoding.GetBytes gives UTF-16 little-endian without a byte order mark, e.g.
            ' "AB" becomes 41 00 42 00. The hash therefore differs from one taken over a UTF-8
            ' form of the same text.
            Dim mBytes() As Byte = mUni.GetBytes(Data)
            ' The byte overload sets IsOK itself through the ByRef argument.
            Return Me.GetRowSetHashCode(mBytes, IsOK)
         Catch ex As Exception
            IsOK = False
            Return ""
         End Try
      End Function

      Protected Function GetRowSetHashCode(ByVal Data() As Byte) As String
         ' New Boolean is a throwaway flag, so callers of these two overloads can detect a failure
         ' only by the empty result.
         Return Me.GetRowSetHashCode(Data, New Boolean)
      End Function

      Protected Function GetRowSetHashCode(ByVal Data As String) As String
         Return Me.GetRowSetHashCode(Data, New Boolean)
      End Function

      ''' <summary>Erstellt einen Hash-Code für dieses Objekt.</summary>
      Public MustOverride Function GetRowHashCode() As String

      ''' <summary>Prüft, ob sich die Daten seit der letzten Synchronisation geändert haben.</summary>
      ''' <returns>Boolean</returns>
      Public MustOverride Function HasDataChanged() As Boolean
   End Class

End Namespace
