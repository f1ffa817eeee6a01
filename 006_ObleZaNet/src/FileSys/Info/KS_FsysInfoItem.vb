Imports ObleZa.Net.Data.Dex3


Namespace FileSys.Info

    ''' <summary>
    ''' Common fields of a file or directory entry that the source and target sides compare. Length,
    ''' FileCount and SubDirCount start at -1 and keep that value until they are set or read from a
    ''' stream.
    ''' </summary>
    Public Class KsFSysInfoBaseItem

        ' Tag für serialisierte Strukturen dieses Typs (einfache checksum).
        Private cBinTag As Integer = &H81001400

        ' Flags für die Struktureigenschaften.
        Protected Const cFlgIsDir As Integer = &H1
        ''' <summary>
        ''' Bits in _Flags. IsDirectory, IsFile, IsArchive and IsHashValid each test one of them, so
        ''' a new flag needs a bit that none of these uses.
        ''' </summary>
        Protected Const cFlgIsFle As Integer = &H2
        Protected Const cFlgArch As Integer = &H1000
        Protected Const cFlgHshValid As Integer = &H2000

        ' Namen der unterstützten Hash-Typen.
        Protected Const cHashStd As String = "KsFileStandard"
        ''' <summary>
        ''' HashFile and CheckFileHash compare these names case-insensitively. Any other name makes
        ''' both return False.
        ''' </summary>
        Protected Const cHashDx3 As String = "KsFileDex3"

        ' Flags der aktuellen Struktur.
        Protected _Flags As Integer = 0

        ' Länge der Fileinfo-Basis.
        Protected _Length As Long = -1
        ' Anzahl enthaltener Files.
        Protected _FileCount As Integer = -1
        ' - Anzahl enthaltener Subdirectories.
        Protected _SubDirCount As Integer = -1
        ' Vollständiger Name des Objektes.
        Protected _FullName As String = String.Empty
        ' Vorläufiger oder alleiniger Name des Objektes (oder ein spezieller = "Alias").
        Protected _Name As String = String.Empty
        ' Erweiterungsteil des Namens.
        Protected _Extention As String = String.Empty
        ' Hash, zur Sicherung von Unveränderlichkeit und zum Vergleich.
        Protected _FileHash As String = String.Empty
        ' Erzeugungszeitpunkt.
        Protected _CreationTimeUTC As Date
        ' Zeitpunkt des letzten Zugriffs.
        Protected _LastAccessUTC As Date
        ' Zeitpunkt des letzten Schreibens.
        Protected _LastWriteUTC As Date
        ' Verwendeter Pfadseparator.
        Protected _DirSepChar As String = IO.Path.DirectorySeparatorChar
        ' Verwendeter Namen des  Hash-Types.
        Protected _HashType As String = String.Empty

        ' Handle für Flag-Operationen.
        Protected _HdlFlgs As New Common20.KsStdInstHelper
        ' Hilfsobjekt für Operationen mit den Typen der System.BitConverter
        ' in bezug auf binär serialisierten Text.
        Protected _HlpText As New Common20.BinData.KsBinConvertHelper

#Region " - Properties."
        Public ReadOnly Property IsDirectory() As Boolean
            Get
                Return _HdlFlgs.FlgState(_Flags, cFlgIsDir)
            End Get
        End Property

        Public ReadOnly Property IsFile() As Boolean
            Get
                Return _HdlFlgs.FlgState(_Flags, cFlgIsFle)
            End Get
        End Property

        Public ReadOnly Property IsHashValid() As Boolean
            Get
                Return _HdlFlgs.FlgState(_Flags, cFlgHshValid)
            End Get
        End Property

        Public ReadOnly Property IsArchive() As Boolean
            Get
                Return _HdlFlgs.FlgState(_Flags, cFlgArch)
            End Get
        End Property

        Public ReadOnly Property CreationTimeUTC() As Date
            Get
                Return _CreationTimeUTC
            End Get
        End Property

        Public ReadOnly Property LastAccessUTC() As Date
            Get
                Return _LastAccessUTC
            End Get
        End Property

        Public ReadOnly Property LastWriteUTC() As Date
            Get
                Return _LastWriteUTC
            End Get
        End Property

        Public ReadOnly Property Extension() As String
            Get
                Return _Extention
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return _Name
            End Get
        End Property

        Public ReadOnly Property FullName() As String
            Get
                Return _FullName
            End Get
        End Property

        ''' <summary>
        ''' Defaults to the local separator. After FromStream it holds the writer's separator, which
        ''' may differ from the local one.
        ''' </summary>
        Public ReadOnly Property DirSepChar() As String
            Get
                Return _DirSepChar
            End Get
        End Property

        Public ReadOnly Property Length() As Long
            Get
                Return _Length
            End Get
        End Property

        Public ReadOnly Property FileCount() As Integer
            Get
                Return _FileCount
            End Get
        End Property

        Public ReadOnly Property SubDirCount() As Integer
            Get
                Return _SubDirCount
            End Get
        End Property

        ''' <summary>
        ''' Gibt die interne Erzeugungsweise des belegten Hash-Types zurück.
        ''' </summary>
        Public ReadOnly Property HashType() As String
            Get
                Return _HashType
            End Get
        End Property

        ''' <summary>
        ''' Gibt den Hash des entfernten Files zurück, oder sofern das aktuelle
        ''' Objekt ein Source-Objekt ist, den Quellhash.
        ''' </summary>
        Public ReadOnly Property FileHash() As String
            Get
                Return _FileHash
            End Get
        End Property
#End Region


#Region " - Header-Interface."
        ' ###############################################################################################
        ' ### Funktion:   Refresh().
        ' ### Aufruf:
        ' ###   - Der Aufrufer will den Header neu einlesen.
        Public Overridable Function Refresh() As Boolean
            ' The base item has nothing to reread and always reports failure. Derived items
            ' override this.
            Return False
        End Function

        ' ###############################################################################################
        ' Funktion:   ToStream().
        ' ### Aufruf:
        ' ###   - Der Aufrufer will die Strukturdaten in einen Stream serialisieren.
        Public Overridable Function ToStream(ByVal Stream As IO.Stream) As Boolean
            Try
                ToStream = True
                ' A missing or read-only stream fails before any byte is written.
                If (Stream Is Nothing OrElse Stream.CanWrite = False) Then
                    ToStream = False
                    Exit Function
                End If

                ' ### Strukturdaten serialisieren.
                Dim Writer As New IO.BinaryWriter(Stream)
                ' A -1 from CalcLength is written as it is. FromStream refuses any length below 1.
                Dim DatLen As Integer = CalcLength()
                ' The field order here must match FromStream exactly, since the record carries no
                ' field names.
                Writer.Write(DatLen)
                ' FromStream compares this tag and skips the record by its length when the tag
                ' differs.
                Writer.Write(cBinTag)
                Writer.Write(_Flags)
                Writer.Write(_Length)
                Writer.Write(_FileCount)
                Writer.Write(_SubDirCount)
                ' ToBinary keeps the DateTimeKind, so FromBinary restores UTC values as UTC.
                Writer.Write(_CreationTimeUTC.ToBinary())
                Writer.Write(_LastAccessUTC.ToBinary())
                Writer.Write(_LastWriteUTC.ToBinary())
                ' Unlike OrElse, Or does not stop at the first failure. Every string is still
                ' written, and only the combined result is returned.
                Dim Fail As Boolean = Not _HlpText.WriteStringUTF8(Stream, _FullName)
                Fail = Fail Or Not _HlpText.WriteStringUTF8(Stream, _Name)
                Fail = Fail Or Not _HlpText.WriteStringUTF8(Stream, _Extention)
                Fail = Fail Or Not _HlpText.WriteStringUTF8(Stream, _DirSepChar)
                Fail = Fail Or Not _HlpText.WriteStringUTF8(Stream, _FileHash)
                Fail = Fail Or Not _HlpText.WriteStringUTF8(Stream, _HashType)
                ToStream = Not Fail
            Catch ex As Exception
                ' Any exception while writing yields False. Bytes already written stay in the
                ' stream.
                ToStream = False
            End Try
        End Function


        ' ###############################################################################################
        ' Funktion:   FromStream().
        ' ### Aufruf:
        ' ###   - Der Aufrufer will die Strukturdaten aus einem Stream deserialisieren.
        Public Overridable Function FromStream(ByVal Stream As IO.Stream) As Boolean
            ' ### Byteposition im Stream für den Start der Datenserialisierung.
            Dim fStrPos As Long = -1
            ' ### Länge der Deserialisierung.
            Dim DatLen As Integer = -1

            Try
                FromStream = True
                ' Seeking is required, because a rejected or broken record is skipped by setting
                ' Position.
                If (Stream Is Nothing OrElse Stream.CanRead = False OrElse Stream.CanSeek = False) Then
                    FromStream = False
                    Exit Function
                End If

                ' ### Positionen sichern.
                fStrPos = Stream.Position
                ' ### Daten deserialisieren.
                Dim Reader As New IO.BinaryReader(Stream)
                DatLen = Reader.ReadInt32()
                ' A length below 1 fails, and the stream is left just behind the length field.
                If (DatLen < 1) Then
                    FromStream = False
                    Exit Function
                End If
                If (Reader.ReadInt32() <> cBinTag) Then
                    ' Skips the whole record. For example, a start of 100 and a length of 60 put
                    ' the stream at 160.
                    Stream.Position = fStrPos + DatLen
                    FromStream = False
                    Exit Function
                End If

                ' Same order as ToStream. Fields read before a failure keep their new values.
                _Flags = Reader.ReadInt32()
                _Length = Reader.ReadInt64()
                _FileCount = Reader.ReadInt32()
                _SubDirCount = Reader.ReadInt32()
                _CreationTimeUTC = Date.FromBinary(Reader.ReadInt64())
                _LastAccessUTC = Date.FromBinary(Reader.ReadInt64())
                _LastWriteUTC = Date.FromBinary(Reader.ReadInt64())
                _FullName = _HlpText.ReadStringUTF8(Stream)
                _Name = _HlpText.ReadStringUTF8(Stream)
                _Extention = _HlpText.ReadStringUTF8(Stream)
                ' From here on DirSepChar holds the writer's separator.
                _DirSepChar = _HlpText.ReadStringUTF8(Stream)
                _FileHash = _HlpText.ReadStringUTF8(Stream)
                _HashType = _HlpText.ReadStringUTF8(Stream)
            Catch ex As Exception
                FromStream = False
                ' ### Versuchen, den Stream in jedem Fall in der richtigen
                ' ### Position zu hinterlassen.
                If (fStrPos > -1 And DatLen > -1) Then
                    Try
                        ' A failed repositioning is ignored, and the result stays False.
                        Stream.Position = fStrPos + DatLen
                    Catch
                    End Try
                End If
                Exit Function
            End Try
        End Function

        ' ###############################################################################################
        ' Funktion:   CalcLength().
        ' ### Aufruf:
        ' ###   - intern.
        Private Function CalcLength() As Integer
            Try
                CalcLength = 0
                ' The fixed part is counted as 8 + 20 + 24 bytes, 24 being the three dates of 8
                ' bytes each. Each string adds what GetSizeUTF8 reports for it.
                CalcLength += 8
                CalcLength += 20
                CalcLength += 24
                CalcLength += _HlpText.GetSizeUTF8(_FullName)
                CalcLength += _HlpText.GetSizeUTF8(_Name)
                CalcLength += _HlpText.GetSizeUTF8(_Extention)
                CalcLength += _HlpText.GetSizeUTF8(_DirSepChar)
                CalcLength += _HlpText.GetSizeUTF8(_FileHash)
                CalcLength += _HlpText.GetSizeUTF8(_HashType)
            Catch ex As Exception
                ' -1 marks a failed size calculation.
                Return -1
            End Try
        End Function
#End Region

    End Class


    ' #####################################################################################
    ' ### File-Info-Item aus dem Source-Bereich.
    ' #####################################################################################
    Partial Public Class KsFsysInfoItemSource
        Inherits KsFSysInfoBaseItem

        ' Objekt des Source-Files.
        Private _InfoObj As IO.FileSystemInfo = Nothing
        ' Basisobjekt des Sourcedirectory.
        Private _BaseDir As IO.DirectoryInfo = Nothing
        ' Alias für das Name der Base.
        Private _Alias As String = String.Empty

#Region " - Properties."
        ''' <summary>
        ''' Refreshes the underlying object on every call, so each read touches the file system.
        ''' </summary>
        Public ReadOnly Property Exists() As Boolean
            Get
                If (_InfoObj Is Nothing) Then
                    Return False
                Else
                    _InfoObj.Refresh()
                    Return _InfoObj.Exists
                End If
            End Get
        End Property

        Public Property SourceHashType() As String
            Get
                Return _HashType
            End Get
            Set(ByVal value As String)
                ' Concatenating with "" turns Nothing into an empty string before Trim.
                _HashType = ("" & value).Trim
            End Set
        End Property

        '''<summary>
        ''' Gibt den Hash des Source-Files zurück.
        ''' Der Hash kann entsprechend der Quelle extern übernommen werden.
        ''' </summary>
        Public Property SourceFileHash() As String
            Get
                Return _FileHash
            End Get
            Set(ByVal value As String)
                _FileHash = ("" & value).Trim
            End Set
        End Property
#End Region


#Region " - Methodeninterface des Info-Items."
        ' ###############################################################################################
        ' Funktion:   SetData().
        ' ### Aufruf:
        ' ###   - Übernahme eines direkt von der Quelle wirkenden IO-Objektes zur Information für den Server.
        Public Function SetData(ByVal Info As IO.FileSystemInfo, ByVal BaseDir As IO.DirectoryInfo, ByVal BaseDirAlias As String) As Boolean
            Try
                SetData = True

                If (Info Is Nothing) Then
                    SetData = False
                    Exit Function
                End If

                ' ### Das InfoObjekt und das BaseObjekt prüfen...
                If (BaseDir Is Nothing And _BaseDir Is Nothing) Then
                    SetData = False
                    Exit Function
                End If

                If (BaseDir IsNot Nothing) Then
                    _BaseDir = BaseDir
                End If
                ' The new Info is stored before the checks below, so it remains even when SetData
                ' fails.
                If (Info.Equals(_InfoObj) = False) Then
                    _InfoObj = Info
                End If
                ' The alias is always replaced, even by Nothing.
                _Alias = BaseDirAlias

                ' The entry must be the base directory or lie under it, tested case-insensitively
                ' on the full names up to a directory separator.
                Dim BaseUp As String = _BaseDir.FullName.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar).ToUpper
                Dim ItemUp As String = _InfoObj.FullName.TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar).ToUpper
                If (ItemUp <> BaseUp AndAlso ItemUp.StartsWith(BaseUp & IO.Path.DirectorySeparatorChar) = False _
                    AndAlso ItemUp.StartsWith(BaseUp & IO.Path.AltDirectorySeparatorChar) = False) Then
                    SetData = False
                    Exit Function
                End If

                ' Only directory and file objects are accepted. Any other FileSystemInfo type
                ' fails.
                Select Case True
                    Case TypeOf Info Is IO.DirectoryInfo
                        SetData = SetDirData(Info)

                    Case TypeOf Info Is IO.FileInfo
                        SetData = SetFileData(Info)

                    Case Else
                        SetData = False
                End Select

            Catch ex As Exception
                SetData = False
            End Try
        End Function

        '''<summary>
        ''' Funktion:   Refresh aus überschriebener Methode.
        '''</summary>
        Public Overrides Function Refresh() As Boolean
            ' Repeats SetData with the stored objects. Before the first SetData the info object is
            ' Nothing, and this returns False.
            Return SetData(_InfoObj, _BaseDir, _Alias)
        End Function

        '''<summary>
        '''  Funktion:   HashFile().
        '''  Erstellt einen Hash des Files, das dieses Objekt bezeichnet. Die Hashbildung
        '''  erfolgt laut Parameter als erweiterter oder standardmäßiger Hash.
        '''</summary>
        Public Overridable Function HashFile(ByVal xHashType As String, _
                                             ByVal ProgrDlgt As KsDx3DataHash.KsDx3HashProgress, ByVal Interval As Integer) As Boolean
            Try
                HashFile = True

                ' Nothing or blank selects the standard hash.
                xHashType = (String.Empty & xHashType).Trim()
                If (String.IsNullOrEmpty(xHashType)) Then
                    xHashType = cHashStd
                End If

                ' Directories and missing objects have no content to hash. Hash, type and valid
                ' flag are cleared so that no stale hash stays marked valid.
                If (_InfoObj Is Nothing OrElse TypeOf _InfoObj Is IO.DirectoryInfo) Then
                    _FileHash = String.Empty
                    _HdlFlgs.FlgHandle(_Flags, cFlgHshValid, False)
                    _HashType = String.Empty
                    HashFile = False
                    Exit Function
                End If
                ' Refresh so that Exists reflects the current disk state, not the state when the
                ' object was created.
                _InfoObj.Refresh()
                If (_InfoObj.Exists = False) Then
                    _FileHash = String.Empty
                    _HdlFlgs.FlgHandle(_Flags, cFlgHshValid, False)
                    _HashType = String.Empty
                    HashFile = False
                    Exit Function
                End If

                Dim hshFsys As New KsDx3DataHash
                Select Case True
                    ' The second argument selects the Dex3 hash instead of the standard one.
                    Case xHashType.ToUpper.Equals(cHashStd.ToUpper)
                        HashFile = hshFsys.MakeFileHash(_InfoObj, False, False, ProgrDlgt, Interval, _FileHash)

                    Case xHashType.ToUpper.Equals(cHashDx3.ToUpper)
                        HashFile = hshFsys.MakeFileHash(_InfoObj, True, False, ProgrDlgt, Interval, _FileHash)

                    ' An unknown hash name fails and clears the hash state below.
                    Case Else
                        HashFile = False
                End Select
                If (HashFile = False) Then
                    _FileHash = String.Empty
                    _HdlFlgs.FlgHandle(_Flags, cFlgHshValid, False)
                    _HashType = String.Empty
                Else
                    _HdlFlgs.FlgHandle(_Flags, cFlgHshValid, True)
                    ' The trimmed name is kept as the caller spelled it. Readers compare it
                    ' case-insensitively.
                    _HashType = xHashType
                End If

            Catch ex As Exception
                HashFile = False
            End Try
        End Function
#End Region

    End Class


    ' #####################################################################################
    ' ### File-Info-Item aus dem Target-Bereich.
    ' #####################################################################################
    Public Class KsFsysInfoItemTarget
        Inherits KsFSysInfoBaseItem

        ' Liste der enthaltenen Files (nur im Verzeichnisobjekt wirksam).
        Private _FileList As New List(Of KsFsysInfoItemTarget)
        ' Liste der enthaltenen Subdirectories (nur im Verzeichnisobjekt wirksam).
        Private _DirList As New List(Of KsFsysInfoItemTarget)

        ' Initialisierungsstatus der Objektliste (nur im Verzeichnisobjekt relevant).
        Private _IsInit As Boolean = False

#Region " - Methodeninterface für das Target-Item."
        ' ###############################################################################################
        ' Funktion:   CheckFileHash.
        ' ### Aufruf:
        ' ###   - Das File-Target wird geprüft...
        ' ###     ...ob es noch existiert (anderenfalls ungültig);
        ' ###     ...ob sein Hash im aktuellen Zustand bildbar ist (anderenfalls inkompatibel);
        ' ###     ...ob der mit dem Hashtyp im Target vollständig übereinstimmt (anderenfalls verändert).
        Public Function CheckFileHash(ByVal TargetFile As IO.FileInfo, _
                                      ByVal ProgrDlgt As KsDx3DataHash.KsDx3HashProgress) As Boolean
            ' Every failure returns False, so the caller cannot tell a missing file, an unusable
            ' hash type and changed content apart.
            Try
                CheckFileHash = True

                If (TargetFile Is Nothing) Then
                    CheckFileHash = False
                    Exit Function
                End If
                ' Refresh so that Exists reflects the file as it is now.
                TargetFile.Refresh()
                If (TargetFile.Exists = False) Then
                    CheckFileHash = False
                    Exit Function
                End If

                ' The expected hash comes from the received record. Without its valid flag and
                ' type there is nothing to compare against.
                If (IsHashValid = False OrElse String.IsNullOrEmpty(_HashType)) Then
                    CheckFileHash = False
                    Exit Function
                End If

                Dim tagHsh As New KsDx3DataHash
                Dim curHsh As String = String.Empty
                Select Case True
                    ' The target is hashed the same way the source hash was made, chosen by the
                    ' stored type name.
                    Case _HashType.ToUpper.Equals(cHashStd.ToUpper)
                        CheckFileHash = tagHsh.MakeFileHash(TargetFile, False, False, ProgrDlgt, -1, curHsh)

                    Case _HashType.ToUpper.Equals(cHashDx3.ToUpper)
                        CheckFileHash = tagHsh.MakeFileHash(TargetFile, True, False, ProgrDlgt, -1, curHsh)
                    Case Else
                        CheckFileHash = False
                End Select
                If (CheckFileHash) Then
                    ' Exact, case-sensitive text comparison of the two hashes.
                    CheckFileHash = (curHsh = _FileHash)
                End If
            Catch
                CheckFileHash = False
            End Try
        End Function

        ' ###############################################################################################
        ' Funktion:   Directories.
        ' ### Aufruf:
        ' ###   - das Directoryobjekt umschließt eine Gruppe von Directories, diese Funktion liefert sie.
        Public ReadOnly Property Directories() As List(Of KsFsysInfoItemTarget)
            Get
                ' Returns the live list, which callers fill and change directly.
                Return _DirList
            End Get
        End Property

        ' ###############################################################################################
        ' Funktion:   Files.
        ' ### Aufruf:
        ' ###   - das Directoryobjekt umschließt eine Gruppe von Files, diese Funktion liefert sie.
        Public ReadOnly Property Files() As List(Of KsFsysInfoItemTarget)
            Get
                Return _FileList
            End Get
        End Property

        ' ###############################################################################################
        ' Funktionen:   IsInit.
        ' ### Aufruf:
        ' ###   - Initialisierungsstatus der Objektliste (nur im Verzeichnisobjekt relevant).
        ' ######################################################################################
        Public Property IsInit() As Boolean
            Get
                ' Set only by callers. Nothing in this class changes it.
                Return _IsInit
            End Get
            Set(ByVal value As Boolean)
                _IsInit = value
            End Set
        End Property
#End Region

    End Class

End Namespace
