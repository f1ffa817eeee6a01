' Helpers for a gateway client: splitting one combined text file into several files, reading blobs
' into memory, making temp file names, clearing a temp folder, and keeping cached lookup lists
' filled from the server. BlobMFCopyExt2 reads the source line by line through ReadStreamLine and
' switches the output file at each separator line. It checks each target with IsPathBelowDir and
' releases all streams through CloseStrmAndWrtRd. The Refresh methods call request methods reached
' through Me, then copy Result or InnerResult (or prtDataConn data) into private fields that
' read-only properties hand out. Several refreshes clear or replace their field before the request
' finishes, so callers should read the property again after a refresh.
Imports System.Text
Imports System.IO

Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.TmxManagementHelper

Partial Friend Class QuavitoGateWayAccess
    Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass
    Implements IDisposable
    ''' <summary>
    ''' extendriertes Kopieren einer Datei aus einer in eine andere
    ''' </summary>
    ''' <param name="Source"></param>
    ''' <param name="DestPath"></param>
    ''' <param name="OverWriteDest"></param>
    ''' <param name="EncS"></param>
    ''' <param name="EncD"></param>
    ''' <param name="ResMsg"></param>
    ''' <returns></returns>
    ''' <remarks>Encoding sollten, bei unterschiedlichen Font-Konventionen, oder wenn Font konvertiet werden muss, verwendet werden</remarks>
    Friend Function BlobMFCopyExt2(ByVal Source As String, _
                                   ByVal DestPath As String, _
                                   ByVal OverWriteDest As Boolean, _
                                   ByVal EncS As Encoding, _
                                   ByVal EncD As Encoding, _
                                   ByRef ResMsg As String) As Boolean
        ' The streams are declared outside the Try so the Finally block can close whatever was
        ' opened before a failure.
        Dim WriteOutFStream As FileStream = Nothing
        Dim ReadInpFStream As FileStream = Nothing
        Dim WriteOutStream As StreamWriter = Nothing
        Dim ReadInpStream As StringReader = Nothing
        '
        Dim DestDir As DirectoryInfo
        Dim LineText, FName, FDest As String
        Dim AbortOp, lResult As Boolean
        '
        Try
            Dim locInf As FileInfo
            '
            lResult = True
            '
            '............... check destination dir
            If Not DestPath.EndsWith("\") Then DestPath &= "\"
            DestDir = New DirectoryInfo(DestPath)
            ' The destination folder is created before the source is checked, so it exists even
            ' when nothing is written.
            If Not DestDir.Exists Then
                DestDir.Create()
            End If
            locInf = New IO.FileInfo(Source)
            ' A missing source returns False without adding any text to ResMsg; Exit Try still
            ' runs the Finally block.
            If Not locInf.Exists Then
                lResult = False
                Exit Try
            Else
                ReadInpFStream = New FileStream(Source, FileMode.Open, FileAccess.Read)
                locInf = Nothing
            End If
            ' Either encoding left as Nothing defaults to UTF-8.
            If EncS Is Nothing Then EncS = New UTF8Encoding
            If EncD Is Nothing Then EncD = New UTF8Encoding
            '
            LineText = Nothing
            AbortOp = False
            FName = String.Empty
            FDest = String.Empty
            '
            Do
                LineText = ReadStreamLine(ReadInpFStream, EncS)
                ' Empty strings are skipped, so blank lines are not written to any output file.
                If Not String.IsNullOrEmpty(LineText) Then
                    ' The text after the marker is the output name relative to DestPath. For
                    ' example "<--- TMX-FILE-SEPARATOR--->sub\a.txt" writes to DestPath &
                    ' "sub\a.txt". Lines before the first separator have no open writer and are
                    ' dropped.
                    If LineText.StartsWith("<--- TMX-FILE-SEPARATOR--->") Then
                        '-> schließe aktuellen Output-File
                        Me.CloseStrmAndWrtRd(WriteOutFStream, WriteOutStream, ReadInpStream)
                        WriteOutFStream = Nothing
                        WriteOutStream = Nothing
                        '-> bestimme neuen Output-File
                        FName = LineText.Substring("<--- TMX-FILE-SEPARATOR--->".Length)
                        FDest = DestPath & FName
                        '-> create new output file
                        Dim finf As New FileInfo(FDest)
                        ' The resolved name must stay below DestPath. "C:\Out\" with "..\x.txt"
                        ' resolves to "C:\x.txt" and is rejected. A message is appended, lines up
                        ' to the next separator are dropped, and the overall result stays True.
                        If Not IsPathBelowDir(DestPath, finf.FullName) Then
                            ResMsg &= "-> Die Datei """ & FName & """ konnte nicht geschrieben werden" & vbNewLine
                        ElseIf Not finf.Exists Then
                            ' A name containing subfolders gets those folders created first.
                            If Not finf.Directory.Exists Then
                                finf.Directory.Create()
                            End If
                            ' CreateNew throws if the file appears between the check and the open.
                            ' The catch below then ends the whole copy with False.
                            WriteOutFStream = New FileStream(FDest, FileMode.CreateNew, FileAccess.Write)
                        Else
                            ' An existing file is truncated and rewritten only when OverWriteDest
                            ' is set; otherwise it is skipped with a message.
                            If OverWriteDest Then
                                WriteOutFStream = New FileStream(FDest, FileMode.Truncate, FileAccess.Write)
                            Else
                                ResMsg &= "-> Die Datei """ & FName & """ konnte nicht geschrieben werden" & vbNewLine
                            End If
                        End If
                        If WriteOutFStream IsNot Nothing Then
                            ' Input lines are decoded with EncS and written with EncD, so
                            ' differing encodings convert the text.
                            WriteOutStream = New StreamWriter(WriteOutFStream, EncD)
                        End If
                        '
                    Else
                        ' WriteLine adds the writer's own line ending, whatever line ending the
                        ' input used.
                        If WriteOutStream IsNot Nothing Then
                            WriteOutStream.WriteLine(LineText)
                        End If
                    End If
                End If
            Loop While LineText IsNot Nothing
        Catch ex As Exception
            ' Exception text is appended after any earlier per-file messages, separated by a blank
            ' line.
            If Not String.IsNullOrEmpty(ResMsg) Then ResMsg &= vbNewLine & vbNewLine
            ResMsg &= "Verarbeitungsfehler! - Fehlerursache:" & vbNewLine & _
                "-----------------------------------------------" & vbNewLine & _
                ex.Message
            lResult = False
        Finally
            ' The current output is closed first, then the input file stream, on every path
            ' including errors.
            Me.CloseStrmAndWrtRd(WriteOutFStream, WriteOutStream, ReadInpStream)
            WriteOutStream = Nothing
            '
            WriteOutFStream = Nothing
            '
            Me.CloseStrmAndWrtRd(ReadInpFStream, Nothing, Nothing)
            ReadInpFStream = Nothing
        End Try
        ' True means the input was processed to its end. Files skipped by the path or overwrite
        ' checks show up only in ResMsg.
        Return lResult
    End Function
    ''' <summary>
    ''' Prüft, ob ein vollständiger Dateipfad unterhalb des angegebenen Verzeichnisses liegt
    ''' </summary>
    Private Function IsPathBelowDir(ByVal BaseDir As String, ByVal FileFullName As String) As Boolean
        ' Only the base is normalised here. FileFullName is expected to be full already, as
        ' FileInfo.FullName is.
        Dim basePath As String = Path.GetFullPath(BaseDir)
        If Not basePath.EndsWith(Path.DirectorySeparatorChar) Then basePath &= Path.DirectorySeparatorChar
        ' The length test excludes the base folder itself, and case is ignored. "C:\Out\" accepts
        ' "c:\out\a.txt" but not "C:\Out2\a.txt", because of the trailing separator.
        Return FileFullName.Length > basePath.Length AndAlso _
            FileFullName.StartsWith(basePath, StringComparison.OrdinalIgnoreCase)
    End Function
    ''' <summary>
    ''' Read Stream-Document (blob) from file and place it in temporay mem-stream
    ''' </summary>
    ''' <param name="BlobSourceFile">complete path to name and file that contains the blob to read</param>
    ''' <param name="MS">returned memory-stream with content</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function BlobRead(ByVal BlobSourceFile As String, ByRef MS As MemoryStream) As Boolean
        Dim StreamIn As FileStream = Nothing
        Try
            StreamIn = New FileStream(BlobSourceFile, FileMode.Open, FileAccess.Read)
            Dim ReadBytes As Integer = 0
            ' Bounds 0 to 65535 make a 65536-byte buffer.
            Dim ReadBlock(65535) As Byte
            '
            If MS IsNot Nothing Then
                Try
                    MS.Close()
                Catch ex As Exception

                End Try
                Try
                    MS.Dispose()
                Catch ex As Exception

                End Try
                MS = Nothing
            End If
            MS = New MemoryStream
            '
            Do
                ReadBytes = StreamIn.Read(ReadBlock, 0, ReadBlock.Length)
                ' Writing leaves the MemoryStream positioned after the last byte, so the caller
                ' must rewind before reading.
                MS.Write(ReadBlock, 0, ReadBytes)
            Loop While ReadBytes >= ReadBlock.Length
            '
            Return True
        Catch ex As Exception
            ' On failure MS is unchanged if the open failed; if the failure came later, MS may
            ' hold partial data.
            Return False
        Finally
            If StreamIn IsNot Nothing Then
                Try
                    StreamIn.Close()
                Catch ex As Exception

                End Try
                Try
                    StreamIn.Dispose()
                Catch ex As Exception

                End Try
                StreamIn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Liefert neuen Dateinamen für temporär gepufferte blobs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function BlobNewFileName(ByVal WithOutExtension As Boolean) As String
        Try
            ' GetRandomFileName gives a random name with an extension. That extension is removed
            ' so that only ".BLOB", or no extension, remains.
            Dim retFName As String = Path.GetFileNameWithoutExtension(Path.GetRandomFileName)
            If Not WithOutExtension Then retFName &= ".BLOB"
            ' The TmxCltBlobs folder is not created here.
            Return Path.GetTempPath & "TmxCltBlobs\" & retFName
        Catch ex As Exception
            ' Callers get an empty string instead of an exception when the name cannot be built.
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Liefert neuen Dateinamen für temporär gepufferte blobs
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function BlobNewFileName() As String
        ' The name returned here carries the ".BLOB" extension.
        Return Me.BlobNewFileName(False)
    End Function
    ''' <summary>
    ''' Cleart Drucker-Temp-Dir
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub ClearPrntTmp()
        Try
            ' The folder lies under the user temp path, in the subfolder named by cTmpSubDir.
            Dim TmpDInf As New System.IO.DirectoryInfo(Path.GetTempPath & cTmpSubDir)
            ' A freshly created folder has nothing to delete, so the method returns at once.
            If Not TmpDInf.Exists Then
                TmpDInf.Create()
                Exit Sub
            End If
            ' Files are collected from all subfolders. Only files are deleted; the folders
            ' themselves remain.
            Dim TmpFils As FileInfo() = TmpDInf.GetFiles("*.*", System.IO.SearchOption.AllDirectories)
            For Each fsTmp As System.IO.FileInfo In TmpFils
                ' Each delete has its own handler, so a locked file does not stop the rest from
                ' being removed.
                Try
                    fsTmp.Delete()
                Catch ex As Exception

                End Try
            Next fsTmp
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Liest Zeile aus Stream, und liefer diese als String zurück
    ''' Kodierpage wird übergebn
    ''' </summary>
    ''' <param name="Strm">Input-Stream</param>
    ''' <param name="Enc">Kodierung</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ReadStreamLine(ByVal Strm As Stream, ByVal Enc As System.Text.Encoding) As String
        ' Raw bytes are gathered first and decoded once, so multi-byte characters in Enc are never
        ' split.
        Dim SMS As MemoryStream = Nothing
        '
        Dim inpChar, NxtChar As Integer
        Dim AbortOp As Boolean
        '
        Try
            SMS = New MemoryStream
            inpChar = 0
            AbortOp = False
            '
            Do
                ' ReadByte returns -1 at end of stream.
                inpChar = Strm.ReadByte
                Select Case inpChar
                    ' On CR or LF the next byte is examined. Any two newline bytes together (CRLF,
                    ' LFCR, CRCR, LFLF) form one line break and end the line by setting inpChar to
                    ' -1.
                    Case 10, 13
                        NxtChar = Strm.ReadByte
                        Select Case NxtChar
                            Case 10, 13
                                inpChar = -1
                            Case Is > 0
                                ' Any other byte is stepped back so the next pass reads it again,
                                ' which requires a seekable stream.
                                Strm.Position -= 1
                            Case Else
                                ' End of stream, or a zero byte, right after a newline byte ends
                                ' the read.
                                AbortOp = True
                        End Select
                    ' A zero byte matches no case and is neither stored nor treated as an end.
                    Case Is > 0
                        SMS.WriteByte(CByte(inpChar))
                    Case Is < 0
                        ' End of stream yields Nothing once no text is left. Text collected before
                        ' it is returned as the last line. The copy loop takes Nothing as end of input.
                        AbortOp = True
                End Select
            Loop While inpChar >= 0
            '
            If AbortOp AndAlso SMS.Length = 0 Then Return Nothing
            '
            Return Enc.GetString(SMS.ToArray)
        Catch ex As Exception
            ' Errors also return Nothing, which the copy loop treats as end of input.
            Return Nothing
        Finally
            If SMS IsNot Nothing Then
                Try
                    SMS.Close()
                Catch ex As Exception

                End Try
                Try
                    SMS.Dispose()
                Catch ex As Exception

                End Try
                SMS = Nothing
            End If
        End Try
    End Function
    ''' <summary>
    ''' Schließt dateioperationen
    ''' </summary>
    ''' <param name="FS">Schreib-Stream</param>
    ''' <param name="SW">Schreibparser</param>
    ''' <param name="SR">Leseparser</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function CloseStrmAndWrtRd(ByRef FS As FileStream, _
                                       ByRef SW As StreamWriter, _
                                       ByRef SR As StringReader) As Boolean
        ' The writer is flushed and closed before the file stream, so buffered text reaches the
        ' file first. Each step has its own handler, so one failure does not skip the rest.
        Try
            ' lResult is never changed, so False comes only from the outer catch. The ByRef
            ' arguments are not reset here; callers set their variables to Nothing themselves.
            Dim lResult As Boolean = True
            '
            If SW IsNot Nothing Then
                Try
                    SW.Flush()
                Catch ex As Exception

                End Try
                Try
                    SW.Close()
                Catch ex As Exception

                End Try
                Try
                    SW.Dispose()
                Catch ex As Exception

                End Try

            End If
            If SR IsNot Nothing Then
                Try
                    SR.Close()
                Catch ex As Exception

                End Try
                Try
                    SR.Dispose()
                Catch ex As Exception

                End Try
            End If
            '
            If FS IsNot Nothing Then
                Try
                    ' Closing a StreamWriter also closes its underlying stream. CanWrite is then
                    ' False, so the flush is skipped instead of throwing.
                    If FS.CanWrite Then FS.Flush()
                Catch ex As Exception

                End Try
                Try
                    FS.Close()
                Catch ex As Exception

                End Try
                Try
                    FS.Dispose()
                Catch ex As Exception

                End Try

            End If
            '
            Return lResult
        Catch ex As Exception
            Return False
        End Try
    End Function

#Region "AttNationsListe - Aktualisieren"

    ''' <summary>
    ''' This field stays Nothing until a refresh succeeds.
    ''' </summary>
    Private _NatList As TmxSelectionItemCollection
    Friend Function RefreshNatList() As Boolean
        Try
            ' The method returns False at once when GetOK(True) fails.
            If Not Me.GetOK(True) Then Return False
            RefreshNatList = True
            '
            If Me.GetSvNatList(False, True) Then
                ' With a result the cached list is replaced. Without one, the previous list is
                ' kept, or an empty list is created if there was none.
                If Me.HasResult Then
                    _NatList = CType(Me.Result, TmxSelectionItemCollection)
                Else
                    If Me._NatList Is Nothing Then Me._NatList = New TmxSelectionItemCollection
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' liefert Nationen-Liste
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ListOfNations As TmxSelectionItemCollection
        Get
            ' This can be Nothing before the first successful refresh.
            Return _NatList
        End Get
    End Property

#End Region

#Region "AttVatListe - Aktualisieren"
    Private _VatList As Weltenor.Common.DataAcc.DataTransportClasses.Misc. _
        TmxVatDataItemCol

    Friend Function RefreshVATList() As Boolean
        ' Country ID 49 is used as the default.
        Return Me.RefreshVATList(49)
    End Function
    ''' <summary>
    ''' liefert aktelle VAT-Liste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RefreshVATList(ByVal CountryID As Integer) As Boolean
        Try
            If Not Me.GetOK(True) Then Return False
            RefreshVATList = True
            '
            If Me.GetVatList(CountryID) Then
                ' This reads InnerResult, unlike the other refreshes, which read Result.
                If Me.HasInnerResult Then
                    _VatList = CType(Me.InnerResult, Weltenor.Common.DataAcc.DataTransportClasses.Misc. _
                        TmxVatDataItemCol)
                Else
                    If _VatList Is Nothing Then _VatList = New Weltenor.Common.DataAcc.DataTransportClasses.Misc. _
                    TmxVatDataItemCol
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' liefern VAT-Liste
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ListOfVAT As Weltenor.Common.DataAcc.DataTransportClasses.Misc. _
        TmxVatDataItemCol
        Get
            ' This is Nothing until RefreshVATList has run.
            Return _VatList
        End Get
    End Property

#End Region

#Region "AttPersListe - Aktualisieren"
    ''' <summary>
    ''' One instance is created with the object and cleared on each refresh, so references obtained
    ''' earlier from ListOfPersons see the new contents.
    ''' </summary>
    Private _PersList As New PersonalList()
    Private _PersList2 As PersonalList
    Private _PersListSvr As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection

    Friend Function RefreshPersLists() As Boolean
        Try
            Dim dtValidFrom, dtValidTo As Date
            Dim IDent As Integer
            Dim strKZ, strName As String

            RefreshPersLists = True
            Dim pt As PersListItem
            '
            _PersList.Clear()
            ' The list is cleared before the request, so a failed request leaves it empty.
            If Me.GetPersList("", True, True) Then
                If Me.HasResult Then
                    _PersListSvr = CType(Me.Result, Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection)
                    For Each si As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem In _PersListSvr
                        IDent = -1
                        strKZ = String.Empty
                        strName = String.Empty
                        ' These defaults stay in place when ValueString is empty or its parts do
                        ' not parse.
                        dtValidFrom = New Date(599266080000000000)
                        dtValidTo = New Date(662694912000000000)
                        Try
                            'ich will jetzt nicht die funktion mit Error-Handler schmücken ;-)
                            Dim str As String = si.ToString
                            ' The display text is parsed from its end. For "Miller, AB (123)",
                            ' IDent becomes 123, strName becomes "Miller" and strKZ becomes "AB".
                            Dim ColonF As Integer = str.LastIndexOf("(")
                            Dim ColonT As Integer = str.LastIndexOf(")")
                            '
                            If ColonF > -1 And _
                                ColonT > -1 And ColonF < ColonT Then
                                Dim rStr As String = str.Substring(ColonF + 1, ColonT - ColonF - 1)
                                ' Non-numeric text between the parentheses falls back to
                                ' si.ValueNumeric.
                                If Not Integer.TryParse(rStr, IDent) Then
                                    IDent = si.ValueNumeric
                                End If
                            End If
                            ColonT = str.LastIndexOf(",")
                            ' A comma counts only when it comes before the last "(". Otherwise the
                            ' whole text before "(" becomes the name and strKZ stays empty.
                            If ColonT > -1 And ColonT < ColonF Then
                                strName = str.Substring(0, ColonT).Trim
                                strKZ = str.Substring(ColonT + 1, ColonF - ColonT - 1).Trim
                            Else
                                ' Without any "(" ColonF is -1, and Substring throws. The catch
                                ' below then uses the whole text as the name and ValueNumeric as
                                ' the ident.
                                strName = str.Substring(0, ColonF).Trim
                                strKZ = String.Empty
                            End If
                            '
                            If Not String.IsNullOrEmpty(si.ValueString) Then
                                'gültigkeitszeit des personisationssatzes ermitteln
                                Try

                                    ' The first 16 hex characters of ValueString hold the binary
                                    ' form of the start date, and the next 16 hold the end date.
                                    ' Each falls back to its default on its own, including when
                                    ' ValueString is too short.
                                    dtValidFrom = Date.FromBinary(System.Long.Parse(si.ValueString.Substring(0, 16), Globalization.NumberStyles.AllowHexSpecifier))
                                Catch ex As Exception
                                    dtValidFrom = New Date(599266080000000000)
                                End Try
                                Try
                                    dtValidTo = Date.FromBinary(System.Long.Parse(si.ValueString.Substring(16, 16), Globalization.NumberStyles.AllowHexSpecifier))
                                Catch ex As Exception
                                    dtValidTo = New Date(662694912000000000)
                                End Try

                            End If
                            '
                        Catch ex As Exception
                            'foehler aufgetreten: default der ident nehmen
                            IDent = si.ValueNumeric
                            strName = si.ToString
                        End Try
                        '
                        pt = New PersListItem(si.ValueNumeric, IDent, strName, _
                            strKZ, si.MyClone, _
                            dtValidFrom, dtValidTo)
                        ' The item keeps si.ValueNumeric and the parsed IDent along with a clone
                        ' of the server item, and copies its deleted flag.
                        pt.IsDeleted = si.IsDeleted
                        _PersList.Add(pt)
                    Next si
                Else
                    ' Without a result, the raw server collection is dropped; _PersList is already
                    ' empty from the Clear above.
                    _PersListSvr = Nothing
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' liefert Personal-Liste
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ListOfPersons As PersonalList
        Get
            Return _PersList
        End Get
    End Property
    Friend ReadOnly Property ListOfPersons2 As PersonalList
        Get
            Return _PersList2
        End Get
    End Property
    ''' <summary>
    ''' This returns the raw server collection from the last refresh, or Nothing if that refresh
    ''' brought no result.
    ''' </summary>
    Friend ReadOnly Property PersSelList() As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Get
            Return _PersListSvr
        End Get
    End Property
#End Region

#Region "AttFzgListe - Aktualisieren"
    ''' <summary>
    ''' One instance is kept and cleared on each refresh, like _PersList.
    ''' </summary>
    Private _FzgList As New FzgList()
    Private _FzgList2 As FzgList
    Private _FzgListSvr As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
    ''' <summary>
    ''' Aktualisieren des FZG-Verzeichnisses
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RefreshVehicleLists() As Boolean
        Try
            Dim IDent, iBlk As Integer
            Dim strKZ, strName As String

            RefreshVehicleLists = True
            '
            _FzgList.Clear()
            If Me.GetFzgList(TmxFzgSortMode.SortByKonzNr, False) Then
                If Me.HasResult Then
                    _FzgListSvr = CType(Me.Result, Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection)
                    For Each si As Weltenor.Common.DataAcc.DataExchange.QuavitoSelectionItem In _FzgListSvr
                        IDent = -1
                        strKZ = String.Empty
                        strName = String.Empty
                        Try
                            'ich will jetzt nicht die funktion mit Error-Handler schmücken ;-)
                            Dim str As String = si.ValueString

                            ' ValueString is split as "code|a/b". For "AB-123|7/42", strKZ becomes
                            ' "AB-123" and strName becomes "42", because the part after "/" is
                            ' tried first.
                            Dim ColonF() As String = str.Split(CChar("|"))
                            strKZ = ColonF(0)
                            '
                            Dim ColonT() As String = ColonF(1).Split(CChar("/"))
                            Try
                                ' Without "/" ColonT(1) throws, and the inner catch uses the whole
                                ' text after "|" as the name. So "AB|X5" gives the name "X5".
                                If Integer.TryParse(ColonT(1), iBlk) Then
                                    strName = iBlk.ToString
                                ElseIf Integer.TryParse(ColonT(0), iBlk) Then
                                    strName = iBlk.ToString
                                Else
                                    strName = ColonT(0)
                                End If
                            Catch ex As Exception
                                strName = ColonF(1)
                            End Try
                            '
                        Catch ex As Exception
                            'fehler aufgetreten: default der ident nehmen
                            IDent = si.ValueNumeric
                            strName = si.ValueNumeric.ToString
                            strKZ = si.ToString
                        End Try
                        '
                        _FzgList.Add(New FzgListItem(si.IDint32, -1, strName, strKZ, si.MyClone))
                    Next si
                Else
                    _FzgListSvr = Nothing
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' liefern dieLister der Fahrzeuge
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property ListOfVehicle As FzgList
        Get
            Return _FzgList
        End Get
    End Property
    Friend ReadOnly Property ListOfVehicle2 As FzgList
        Get
            Return _FzgList2
        End Get
    End Property
    Friend ReadOnly Property VehicleSelList() As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Get
            Return _FzgListSvr
        End Get
    End Property
#End Region

#Region "KSST - Allgemeine Listen aktualisieren"

    ''' <summary>
    ''' Ermittelt Liste der Kommunikationsarten
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RefreshCommTypeList(ByVal SortType As Integer, ByVal ShowDeleted As Boolean) As Boolean
        Try
            Try
                RefreshCommTypeList = True
                '
                MyBase.RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Kommunikationsarten..."))
                ' ResetClass runs before the request, before the result fields are read.
                MyBase.ResetClass()
                '
                Dim lPars As New Weltenor.Common.FktHdl.TmxParameters
                With lPars
                    .Add("SortType", New Weltenor.Common.FktHdl.QuavitoParamItem("SortType", _
                        SortType, Weltenor.Common.FktHdl.QuavitoParamDataTypes.TmxUInt32))
                    .Add("ShowDeleted", New Weltenor.Common.FktHdl.QuavitoParamItem("ShowDeleted", _
                        ShowDeleted, Weltenor.Common.FktHdl.QuavitoParamDataTypes.TmxBoolean))
                End With
                If Me.prtDataConn.SendCommand("TmxCtrl/1.0/System/Listings/General/CommTypes", lPars) Then
                    ' Both sides are lowercased, so the type name is compared without regard to
                    ' case.
                    Select Case Me.prtDataConn.ResultDataType.ToLower
                        Case "TmxSelItmLstBIN".ToLower
                            ' The binary list is deserialised straight into the field behind
                            ' CommTypeList.
                            _CommTypeList = TmxSelectionItemCollection.Deserial(Me.prtDataConn.ResultData)
                        Case "TmxSelItmLstTLV".ToLower
                            ' For the TLV type no list is read and _CommTypeList keeps its
                            ' previous value. Any other type changes nothing, and the method still
                            ' returns True.
                            Me.prtResult = Nothing
                    End Select
                Else
                    ' A failed send returns False and leaves the previous list in place.
                    RefreshCommTypeList = False
                    If Me._ShowMsgBox Then MyBase.ShowMsgBox()
                End If
            Catch ex As Exception
                RefreshCommTypeList = False
                ' The exception is kept in prtLastExcept so callers can inspect it after a False
                ' result.
                Me.prtLastExcept = ex
                Me.prtResult = Nothing
            End Try
        Finally
            ' The closing event, built with True, is raised on every path, including errors.
            MyBase.RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function
    ''' <summary>
    ''' Holt Server-Liste
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function RefreshServerList() As Boolean
        Try
            Try
                RefreshServerList = True
                '
                MyBase.RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg("Lade Serverliste ..."))
                MyBase.ResetClass()
                '
                Dim lPars As New Weltenor.Common.FktHdl.TmxParameters
                ' The command is sent with an empty parameter set.
                If Me.prtDataConn.SendCommand("TmxFClt/1.0/DEX/?/GetServers", lPars) Then
                    ' The reply is Base64 text holding UTF-8 bytes, decoded into a string in
                    ' prtResult. Invalid Base64 throws and makes the method return False.
                    Dim FlData As String = New UTF8Encoding().GetString(System.Convert.FromBase64String(Me.prtDataConn.ResultData))
                    Me.prtResult = FlData
                Else
                    RefreshServerList = False
                    If Me._ShowMsgBox Then MyBase.ShowMsgBox()
                End If
            Catch ex As Exception
                RefreshServerList = False
                Me.prtLastExcept = ex
                Me.prtResult = Nothing
            End Try
        Finally
            MyBase.RaiseEvent_Action(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(True))
        End Try
    End Function
#End Region

#Region "KSST Liste aktualisieren"
    Private _QuavariaAccntList As New Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
        TmxQuavariaKontenCol
    Friend Function RefreshQuavariaAccountLists() As Boolean
        Try
            RefreshQuavariaAccountLists = True
            '
            _QuavariaAccntList.Clear()
            If Me.QuavariaGetKtoList(TmxQuavariaKtoSortModes.KtoNr, False, False, False) Then
                If Me.HasResult Then
                    _QuavariaAccntList = CType(Me.Result, Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
                        TmxQuavariaKontenCol)
                Else
                    ' Nothing here is only temporary; the Finally block replaces it with an empty
                    ' collection.
                    _QuavariaAccntList = Nothing
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            ' This runs on every path, so ListCashAccnts never returns Nothing after a refresh,
            ' even a failed one.
            If Me._QuavariaAccntList Is Nothing Then Me._QuavariaAccntList = New Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
                TmxQuavariaKontenCol
        End Try
    End Function

    Friend ReadOnly Property ListCashAccnts As Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
        TmxQuavariaKontenCol
        Get
            Return _QuavariaAccntList
        End Get
    End Property

#End Region

#Region "Btext-Liste Aktualisieren"
    Private _QuavariaBTextList As New Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
        TmxQuavariaBtxtItemCol

    Friend Function RefreshQuavariaBTextLists() As Boolean
        Try
            RefreshQuavariaBTextLists = True
            '
            _QuavariaBTextList.Clear()
            If Me.QuavariaGetBtxtList Then
                If Me.HasResult Then
                    _QuavariaBTextList = CType(Me.Result, Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
                        TmxQuavariaBtxtItemCol)
                Else
                    _QuavariaBTextList = Nothing
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            ' This runs on every path, so ListCashBText is never Nothing after a refresh.
            If Me._QuavariaBTextList Is Nothing Then Me._QuavariaBTextList = New Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
                TmxQuavariaBtxtItemCol
        End Try
    End Function

    Friend ReadOnly Property ListCashBText As Weltenor.Common.DataAcc.DataTransportClasses.Kasse. _
        TmxQuavariaBtxtItemCol
        Get
            Return _QuavariaBTextList
        End Get
    End Property

#End Region

#Region "Kommunikations-Art-Liste"
    Private _CommTypeList As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
    Friend ReadOnly Property CommTypeList As Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
        Get
            ' The empty collection is created on first access, so callers never get Nothing, even
            ' before RefreshCommTypeList has loaded anything.
            If _CommTypeList Is Nothing Then _CommTypeList = New Weltenor.Common.DataAcc.DataExchange.TmxSelectionItemCollection
            Return _CommTypeList
        End Get
    End Property
#End Region


#Region "AttTermine - Aktualisieren"
    ''' <summary>
    ''' Created with the object; the property returns this same instance each time.
    ''' </summary>
    Private _TerminListe As New DatesList()
    ''' <summary>
    ''' liefert Termin-Liste
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend ReadOnly Property Termine As DatesList
        Get
            Return _TerminListe
        End Get
    End Property
#End Region

#Region "BLhn-Listen"

    ''' <summary>
    ''' Created with the object; BLhnDataTypes always returns this one instance.
    ''' </summary>
    Private _BLhnDTypes As New BLhnDtaTypeList()
    Friend ReadOnly Property BLhnDataTypes As BLhnDtaTypeList
        Get
            Return _BLhnDTypes
        End Get
    End Property

    ''' <summary>
    ''' Created with the object; BLhnInitItems always returns this one instance.
    ''' </summary>
    Private _BLhnInitList As New BLhnInitItemList
    Friend ReadOnly Property BLhnInitItems As BLhnInitItemList
        Get
            Return _BLhnInitList
        End Get
    End Property

#End Region

End Class
