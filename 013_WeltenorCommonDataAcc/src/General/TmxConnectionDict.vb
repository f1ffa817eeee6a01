' Keeps a set of database connection entries keyed by connection name, plus a main user name and
' password that entries flagged with UseMainUserID take on when read through the indexer. Adding
' through this type goes via the shadowing Add, which invents or de-duplicates names so keys stay
' unique, and FromTlv reuses that path when rebuilding the set. ToTlv and FromTlv turn the whole
' set, with a name and description, into one TLV block and back, and WriteToFile and ReadFromFile
' wrap them in file I/O. The main credentials live only in memory and must be supplied again after
' loading.
Imports ObleZa.Common.Tools
Imports Weltenor.Common.Tools.Security
Imports Weltenor.Common.DataAcc.TlvHandling
Imports Weltenor.Common.DataAcc.TlvHandling.Functions
Imports Weltenor.Common.DataAcc.General
Imports ObleZa.Common.DAP.TlvBinary

Namespace General
   <Serializable()> _
   <TmxCodeInfo("Max Beispiel", "2009-12-04", "0.2.3", _
                LastChangeDesc:="Änderungen der TagIDs")> _
   Public Class TmxConnectionDict : Inherits Dictionary(Of String, TmxConnectionItem)
      Implements ITmxTlvHdl
      ''' <summary>
      ''' Written as the first four bytes by ToTlv, required (after masking) by FromTlv, and
      ''' returned by TagID.
      ''' </summary>
      Private Const cTAGID As Integer = 65793
      Public Sub New()
      End Sub
      ''' <summary>
      ''' Goes through the Friend setters, so both values are trimmed and the password also derives
      ''' _PwdKey.
      ''' </summary>
      Public Sub New(ByVal xUserName As String, ByVal xPwd As String)
         Me.MainUserName = xUserName
         Me.MainPwd = xPwd
      End Sub

      ''' <summary>
      ''' Restores only the base dictionary contents; _MainUserName and _MainPwd stay Nothing, while
      ''' the initialised fields get fresh defaults.
      ''' </summary>
      Public Sub New(ByVal Info As System.Runtime.Serialization.SerializationInfo, ByVal Context As System.Runtime.Serialization.StreamingContext)
         MyBase.New(Info, Context)
      End Sub

      ''' <summary>
      ''' The Boolean result of FromTlv is dropped here, so on bad data the new dictionary simply
      ''' holds whatever was read before the failure.
      ''' </summary>
      Public Sub New(ByVal TlvData As Byte())
         FromTlv(TlvData)
      End Sub

      <TmxCodeInfo("Max Beispiel", "2009-12-05", "0.3.2", LastChangeDesc:="")> _
      Public Shadows Sub Add(ByVal ConnItem As TmxConnectionItem)
         ' An empty name gets a generated one: with "Neue Verbindung #1" already present, the loop
         ' tries #1, finds it taken, then settles on #2.
         If ConnItem.ConnectionName.Length < 1 Then
            'Namen erzeugen
            Dim L As Integer = 0
            ' L doubles as counter and loop flag; setting it to 0 on a free name ends the loop.
            Do
               L += 1
               ConnItem.ConnectionName = "Neue Verbindung #" + L.ToString
               If Not Me.ContainsKey(ConnItem.ConnectionName) Then
                  L = 0
               End If
            Loop While L >= 1
         Else
            ' A taken name is rebuilt from its text before the last '#' plus " #n", using the
            ' lowest n that is free.
            If Me.ContainsKey(ConnItem.ConnectionName) Then
               Dim S As String = String.Empty
               Dim P As Integer = ConnItem.ConnectionName.LastIndexOf("#")
               ' The check needs P > 0, so a '#' at index 0 is not treated as a numeric suffix and
               ' the whole trimmed name becomes the base.
               If P > 0 Then
                  S = ConnItem.ConnectionName.Substring(0, P).Trim
               Else
                  S = ConnItem.ConnectionName.Trim
               End If
               Dim L As Integer = 0
               Do
                  L += 1
                  ' Example: adding "Prod" while "Prod" and "Prod #1" exist gives "Prod #2";
                  ' adding "Prod #1" again strips to "Prod" and also ends at "Prod #2".
                  ConnItem.ConnectionName = S + " #" + L.ToString
                  If Not Me.ContainsKey(ConnItem.ConnectionName) Then
                     L = 0
                  End If
               Loop While L >= 1

            End If
         End If
         ' The caller's item is renamed in place, so its ConnectionName always equals the key it
         ' is stored under.
         MyBase.Add(ConnItem.ConnectionName, ConnItem)
      End Sub
      ''' <summary>
      ''' Gibt einen Datensatz zurück.  Diese Eigenschaft wurde überschrieben, um bei
      ''' einem Schlüssel, für den ein Benutzername bzw. Passwort fehlt, die in dieser
      ''' Klasse gespeicherten Benutzerdaten zu verwenden.
      ''' </summary>
      ''' <param name="ConnectionName">Name der Datenbankverbindung
      ''' </param>
      ''' <value> Der zum angegebenen Schlüssel gehörende Datensatz.
      ''' </value>
      ''' <exception cref="System.Collections.Generic.KeyNotFoundException">
      ''' Wenn der angegebene Schlüssel nicht existiert, wird als Fehler eine
      ''' KeyNotFoundException geworfen.
      ''' </exception>
      Default Public Overloads ReadOnly Property Item(ByVal ConnectionName As String) As TmxConnectionItem
         Get
            ' Looks up the stored entry, then builds a separate item, so changes to the returned
            ' object do not reach the dictionary.
            Dim T As TmxConnectionItem = MyBase.Item(ConnectionName)
            Dim CI As New TmxConnectionItem
            With CI
               .ConnectionName = T.ConnectionName
               .ServerType = T.ServerType
               .Database = T.Database
               .Server = T.Server
               If T.UseMainUserID Then
                  'Wenn der alte Schlüssel Passwort verwendet wurde, den jetzt verwenden
                  .UseMainUserID = True
                  .UserName = Me._MainUserName
                  ' PwdKey is assigned before PassWord because the PassWord setter encrypts with
                  ' the item's current key.
                  .PwdKey = TmxCrytography.MakeKeyQuavito(Me._MainUserName)
                  .PassWord = Me._MainPwd
               Else 'Anderes Passwort verwenden
                  .UseMainUserID = False
                  .UserName = T.UserName
                  .PwdKey = T.PwdKey
                  .PassWord = T.PassWord
               End If

            End With
            Return CI
         End Get
      End Property
      <NonSerialized()> _
      Private _MainUserName As String
      Friend Property MainUserName() As String
         Get
            Return _MainUserName
         End Get
         Set(ByVal Value As String)
            ' Concatenating with String.Empty turns Nothing into "" before trimming, so the field
            ' never stays Nothing after a set.
            Me._MainUserName = (String.Empty + Value).Trim
         End Set
      End Property

      <NonSerialized()> _
      Private _MainPwd As String
      ''' <summary>
      ''' Setting the password also refreshes _PwdKey; an empty or Nothing value leaves an empty key
      ''' array.
      ''' </summary>
      Friend WriteOnly Property MainPwd() As String
         Set(ByVal Value As String)
            Me._MainPwd = (String.Empty + Value).Trim
            If Me._MainPwd.Length = 0 Then
               _PwdKey = New Byte() {}
            Else
               Me._PwdKey = TmxCrytography.MakeKeyQuavito(Me._MainPwd)
            End If
         End Set
      End Property
      <NonSerialized()> _
      Private _PwdKey() As Byte = New Byte() {}
      ''' <summary>
      ''' Name and description are kept as TLV string objects, so ToTlv can write them and FromTlv
      ''' can replace them directly.
      ''' </summary>
      Private _Name As New KsTlvBinUCStr(TmxInternTagIDs.DBDictName, String.Empty)
      Public Property Description() As String
         Get
            Return Me._Description.value
         End Get
         Set(ByVal value As String)
            Me._Description.value = (String.Empty + value).Trim
         End Set
      End Property

      Private _Description As New KsTlvBinUCStr(TmxInternTagIDs.DBDictDescription, String.Empty)
      Public Property Name() As String
         Get
            Return Me._Name.value
         End Get
         Set(ByVal value As String)
            Me._Name.value = (String.Empty + value).Trim
         End Set
      End Property

      ''' <summary>
      ''' Einlesen der Verbindungsdaten aus der angegebenen Byte-Folge
      ''' </summary>
      ''' <param name="Data">Byte-Folge, aus der die Daten extrahiert werden sollen
      ''' </param>
      ''' <returns>True, wenn die Verbindungsdaten ohne Fehler aus der TLV-Folge
      ''' entnommen werden konnten, sonst False.
      ''' </returns>
      Public Function FromTlv(ByVal Data() As Byte) As Boolean Implements TlvHandling.ITmxTlvHdl.FromTlv
         Dim SourceStrm As System.IO.MemoryStream = Nothing
         Try
            SourceStrm = New System.IO.MemoryStream(Data)
            Dim ReadBytes(3) As Byte
            SourceStrm.Read(ReadBytes, 0, 4)
            Dim TagID As Integer = System.BitConverter.ToInt32(ReadBytes, 0)
            ' Only the low 24 bits are compared, so whatever the top byte holds does not affect
            ' the tag check.
            TagID = TagID And &HFFFFFF
            If TagID <> TmxConnectionDict.cTAGID Then
               Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", _
                                                     TagID, TmxConnectionDict.cTAGID)
            End If
            If SourceStrm.Read(ReadBytes, 0, 4) < 4 Then Throw New System.IO.EndOfStreamException()
            ' The length counts only the nested TLV data after the header, matching what ToTlv
            ' writes back at offset 4.
            Dim DataLen As UInteger = BitConverter.ToUInt32(ReadBytes, 0)
            If DataLen > 0 Then
               ReadBytes = New Byte(DataLen - 1) {}
               ' Seeks past the full header, including the flags byte, before reading DataLen
               ' payload bytes; a short read throws and ends in False.
               SourceStrm.Position = Tag.cByteHeaderLen
               If SourceStrm.Read(ReadBytes, 0, ReadBytes.Length) < ReadBytes.Length Then Throw New System.IO.EndOfStreamException()
            End If
            Dim TlvFact As New KsTlvBinNativeTypeFactory(ReadBytes)
            Dim Ok As Boolean = False
            Dim GCol As KsGenericCollection(Of KsTlvBinInfoEx) = _
               TlvFact.AnalyseData(Ok)
            If Not Ok Then
               Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", _
                                                "TmcConntextionDict.FromTLV")
            End If
            ' Each nested tag is sent to its handler by ID; tags not listed are skipped without
            ' error.
            For Each TagInfo As KsTlvBinInfoEx In GCol


               Select Case TagInfo.TagID
                  Case TmxInternTagIDs.DBDictName
                     _Name = New KsTlvBinUCStr(ReadBytes, TagInfo)
                  Case TmxInternTagIDs.DBDictDescription
                     _Description = New KsTlvBinUCStr(ReadBytes, TagInfo)
                  Case TmxInternTagIDs.TmxConnectionItemTID
                     Dim DBItem As New TmxConnectionItem
                     TmxTlvHandler.FromTlv(ReadBytes, TagInfo, DBItem)
                     ' Entries are appended through the de-duplicating Add without clearing
                     ' existing ones, so loading into a filled dictionary can produce renamed
                     ' copies.
                     Me.Add(DBItem)
               End Select
            Next

            Return True
         Catch ex As Exception
            ' Any exception, including a tag mismatch or analysis failure, becomes False, and
            ' entries already added stay in place.
            Return False
         Finally
            If Not SourceStrm Is Nothing Then
               SourceStrm.Close()
               SourceStrm.Dispose()
            End If
         End Try
      End Function


      Public ReadOnly Property TagID() As Integer Implements TlvHandling.ITmxTlvHdl.TagID
         Get
            Return cTAGID
         End Get
      End Property

      ''' <summary>
      ''' Rückgabe der TLV-Struktur für die Spalten eines Wertes
      ''' </summary>
      ''' <param name="ResultOK">[Out] Wird ResultOK gesetzt wird festgelegt, ob
      ''' bei der Serialisierung in die TLV-Form Fehler auftraten
      ''' </param>
      ''' <returns>Byte-Folge in der die gespeicherten Verbindungsdaten als TLV-Folge
      ''' abgelegt sind.
      ''' </returns>
      ''' <remarks>Die TLV-Struktur hat folgenden Aufbau:
      ''' <list type="table">
      '''    <listheader>
      '''       <term>Pos.</term>
      '''       <description>Beschreibung</description>
      '''    </listheader>
      '''    <item>
      '''       <term>0-3</term>
      '''       <description>TagID</description>
      '''    </item>
      '''    <item>
      '''       <term>4-7</term>
      '''       <description>Länge der enthaltenen Daten incl. der TLV-
      '''                    Strukturen. Wobei die Länge der enthaltenen TLV-
      '''                    Strukturen mitgezählt wird, der eigentliche Header
      '''                    aber nicht.</description>
      '''  </item>
      ''' <item>
      '''       <term>8</term>
      '''       <description>DatenFlags</description>
      ''' </item>
      ''' <item>
      '''    <term>9-...</term>
      '''    <description>Beginn der TLV-Strukturen, die den Inhalt der
      '''                 im Datenhalter hinterlegten Objekte (zum Beispiel
      '''                 Spaltendaten) enthalten.</description>
      ''' </item>
      ''' </list>
      ''' </remarks>
      Public Function ToTlv(ByRef ResultOK As Boolean) As Byte() Implements TlvHandling.ITmxTlvHdl.ToTlv
         ' Starts as True and is set to False only in the Catch block.
         ResultOK = True
         Dim DestStrm As System.IO.MemoryStream = Nothing
         Try
            'ContainStructureFlag
            Dim DataLen As UInteger = 0
            DestStrm = New System.IO.MemoryStream
            'Kopfdaten einfügen
            DestStrm.Write(System.BitConverter.GetBytes(TmxConnectionDict.cTAGID), 0, 4)
            ' Writes a zero length as a placeholder, which is overwritten at offset 4 once all
            ' parts are written.
            DestStrm.Write(BitConverter.GetBytes(DataLen), 0, 4)
            ' The one-byte type marker belongs to the header and is not added to DataLen.
            DestStrm.WriteByte(KsTlvBinDataTypes.TLVstruct)
            'Beschreibung und Name einfügen
            DestStrm.Write(Me._Description.GetTlvBytes, 0, Me._Description.TotalLength)
            DataLen += Me._Description.TotalLength
            'Name  
            DestStrm.Write(Me._Name.GetTlvBytes, 0, Me._Name.TotalLength)
            DataLen += Me._Name.TotalLength
            Dim ConnItemData() As Byte

            ' Serialises the stored items from Values, not the copies built by the indexer, so
            ' main credentials are never copied into the output.
            For Each TmxConnectionItem As TmxConnectionItem In Me.Values
               Dim ItemOK As Boolean = False
               ConnItemData = TmxTlvHandler.ToTlv(TmxConnectionItem, ItemOK)
               If Not ItemOK Then
                  Throw New TmxTlvGeneralException("Fehler bei der Serialisierung eines Verbindungseintrags", _
                                                   "TmxConnectionDict.ToTlv")
               End If
               'Anzahl an bisher geschriebenen Bytes merken und zählen
               DataLen += CType(ConnItemData.Length, UInteger)
               DestStrm.Write(ConnItemData, 0, ConnItemData.Length)
            Next
            'für Data-Len eintragen
            DestStrm.Position = 4
            ' Back-patches the real length. Example: a 20-byte description, a 16-byte name and two
            ' 50-byte items give DataLen 136.
            DestStrm.Write(BitConverter.GetBytes(DataLen), 0, 4)
            Return DestStrm.ToArray

         Catch ex As Exception
            ResultOK = False
         Finally

            If Not DestStrm Is Nothing Then
               DestStrm.Close()
               DestStrm.Dispose()
            End If
         End Try
         ' Reached only after an exception, so a failed conversion returns an empty array with
         ' ResultOK False.
         Return New Byte() {}
      End Function
      Public ReadOnly Property TypeID() As ObleZa.Common.DAP.TlvBinary.KsTlvBinDataTypes Implements TlvHandling.ITmxTlvHdl.TypeID
         Get
            Return KsTlvBinDataTypes.SKH
         End Get
      End Property

      Public Function WriteToFile(ByVal FilePathName As String) As Boolean
         Dim F As System.IO.FileInfo = Nothing
         Dim S As System.IO.FileStream = Nothing
         Try
            Dim Status As Boolean
            ' The data is serialised before the file is opened, so a failed conversion leaves any
            ' existing file untouched.
            Dim TlvData() As Byte = Me.ToTlv(Status)
            If Status = False Then
               Return False
            Else
               F = New System.IO.FileInfo(FilePathName)
               If Not F.Exists Then
                  If (Not F.Directory.Exists) Then
                     F.Directory.Create()
                  End If
                  ' CreateNew for a new path, after creating missing folders; Truncate for an
                  ' existing file, so its old content is fully replaced.
                  S = New System.IO.FileStream(FilePathName, IO.FileMode.CreateNew)
               Else
                  S = New System.IO.FileStream(FilePathName, IO.FileMode.Truncate)
               End If
               S.Write(TlvData, 0, TlvData.Length)
               Return True
            End If

         Catch ex As Exception
            Return False
         Finally
            If (Not S Is Nothing) Then
               S.Flush()
               S.Close()
               S.Dispose()
            End If
         End Try
      End Function
      Public Function ReadFromFile(ByVal FilePathName As String) As Boolean
         Dim F As System.IO.FileInfo
         Dim S As System.IO.FileStream
         Dim Ok As Boolean = True
         S = Nothing
         F = Nothing
         Try
            F = New IO.FileInfo(FilePathName)
            ' A missing file gives False through Exit Try; the Finally block still runs with S
            ' still Nothing.
            If (Not F.Exists()) Then
               Ok = False
               Exit Try
            End If
            S = New System.IO.FileStream(FilePathName, IO.FileMode.Open)
            ' The buffer size is the file length converted to Integer, so a file too large for
            ' that throws and yields False.
            Dim data(CType(S.Length - 1, Integer)) As Byte
            S.Read(data, 0, data.Length)
            ' An empty file gives an empty array, whose tag reads as zero and fails the tag check,
            ' so the result is False.
            If Not Me.FromTlv(data) Then
               Ok = False
            End If
         Catch ex As Exception
            Ok = False

         Finally
            If (Not S Is Nothing) Then
               S.Close()
               S.Dispose()
            End If
         End Try
         Return Ok
      End Function
      Public Overrides Function ToString() As String
         ' Falls back to Object.ToString, the type name, while no dictionary name is set.
         If _Name.value.Length = 0 Then
            Return MyBase.ToString
         Else
            Return _Name.value
         End If
      End Function
   End Class


End Namespace
