' Reads a server log that consists of a text file plus a sidecar index file of fixed 30-byte
' records, and answers queries by record number, by byte address or by UTC time range filtered by
' entry type. OpenLog opens the text stream and the index of the same base name and caches the
' record count and the first and last record dates. The index-based lookups (GetIndexObj,
' GetFirstIndexOfDate) then let GetDataLine and GetDataLines seek into the text stream. The
' directory overload of GetDataLines walks the range month by month, then day by day, then hour by
' hour, probing period file names and reopening each match through OpenLog. A separate Info
' stream, with its own open and close, pairs index items with info records; almost every method
' reports failure through a Boolean result and swallows exceptions.
Imports System.Text
Imports System.IO

Namespace Logging.Server

    Public Class KsSvrLogReader
        Implements IDisposable

        ''' <summary>
        ''' Size in bytes of one index record; GetMaxItems divides the index stream length by it to
        ''' count records.
        ''' </summary>
        Const cIndexLen As Integer = 30
        ''' <summary>
        ''' Extension of the index file that sits beside a log file under the same base name.
        ''' </summary>
        Const cIndexFileExt As String = ".KPIX"

        '''<summary>Just an InvariandCultureInfo as shortcut</summary>
        Private _CIinvar As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        '''<summary>Just a german CultureInfo for fomratting</summary>
        Private _CIdeu As New Globalization.CultureInfo("de-DE")

        '''<summary>All known/permitted Logging Types</summary>
        Private _LogTypes As String() = New String() {"", "ERR", "WRN", "TFC", "TRC", "CON", "PRT", "INF", "DAT", "TME" _
                                                      }

        Private _encUTF As New UTF8Encoding
        ''' <summary>
        ''' Text log stream opened by OpenLog; GetDataLine and the String overload of GetDataLines
        ''' move its Position directly, so those calls share one read position.
        ''' </summary>
        Private _FSP As FileStream = Nothing
        ''' <summary>
        ''' Index stream; stays Nothing when no index file exists next to the log, and then every
        ''' index-based method returns False.
        ''' </summary>
        Private _FSI As FileStream = Nothing
        ''' <summary>
        ''' Info stream, managed only by InfoOpen, InfoClose and Dispose; Close leaves it and
        ''' _FIInfo untouched.
        ''' </summary>
        Private _FSInfo As FileStream = Nothing
        Private _FIInfo As FileInfo = Nothing
        ''' <summary>
        ''' Directory of the last file passed to InfoOpen; InfoGetInfoObject looks up other info
        ''' files in it, and InfoClose does not clear it.
        ''' </summary>
        Private _DIInfo As DirectoryInfo = Nothing
        Private _FullName As String = String.Empty
        Private _FileName As String = String.Empty
        ''' <summary>
        ''' 1900-01-01 serves as the value for "no file open" here and in _MaxDate; Close restores
        ''' both to it.
        ''' </summary>
        Private _MinDate As DateTime = New Date(1900, 1, 1)
        Private _MaxDate As DateTime = New Date(1900, 1, 1)
        ''' <summary>
        ''' Number of whole index records in the open file, -1 when nothing is open or no index
        ''' exists.
        ''' </summary>
        Private _ItemCount As Int64 = -1

#Region "Public Functions"

        Public ReadOnly Property CurrentFileName As String
            Get
                Return _FileName
            End Get
        End Property

        Public ReadOnly Property CurrentFileFullName As String
            Get
                Return _FullName
            End Get
        End Property

        ''' <summary>
        ''' Filled by OpenLog from index records 0 and count minus one; stays at 1900-01-01 when
        ''' there is no index or it is empty.
        ''' </summary>
        Public ReadOnly Property FirstDateUTC As DateTime
            Get
                Return _MinDate
            End Get
        End Property

        Public ReadOnly Property LastDateUTC As DateTime
            Get
                Return _MaxDate
            End Get
        End Property

        ''' <summary>
        ''' Opens a log and its index, replacing any file opened before. A missing index still gives
        ''' True, but then the dates stay at their defaults and index-based queries fail.
        ''' </summary>
        Public Function OpenLog(LogFile As FileInfo) As Boolean
            Try
                OpenLog = True
                If (Me.IsDisposed Or Me.IsDisposing) Then
                    OpenLog = False
                    Exit Function
                End If

                ' Closing first releases the previous file's streams and resets count and dates,
                ' so no value from the old file survives into the new one.
                Me.Close()
                LogFile.Refresh()
                If Not (LogFile.Exists) Then OpenLog = False : Exit Function

                ' FileShare.ReadWrite lets another process keep writing the log while it is read
                ' here.
                _FSP = LogFile.Open(FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                _FileName = LogFile.Name
                _FullName = LogFile.FullName
                ' Swaps the extension for the index extension, e.g. a path ending in X_M03.TXT
                ' becomes one ending in X_M03.KPIX.
                Dim fn As String = LogFile.FullName.Substring(0, LogFile.FullName.Length - LogFile.Extension.Length) & cIndexFileExt
                Dim idxfile As New FileInfo(fn)
                If (idxfile.Exists) Then
                    _FSI = idxfile.Open(FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                End If

                ' The count must be set before the last record is read, because that record's
                ' number is _ItemCount - 1.
                _ItemCount = Me.GetMaxItems

                Dim it As New KsSvrLogIndexItem
                ' The same item object is reused for both reads; a failed read leaves the
                ' corresponding date at its default.
                If (Me.GetIndexObj(0, it)) Then _MinDate = it.DateUTC
                If (Me.GetIndexObj(_ItemCount - 1, it)) Then _MaxDate = it.DateUTC

            Catch ex As Exception
                OpenLog = False
            End Try
        End Function

        ''' <summary>
        ''' Releases only the index and log streams and resets the cached file data. Once disposed
        ''' it returns True without doing anything.
        ''' </summary>
        Public Function Close() As Boolean
            Try
                If (Me.IsDisposed Or Me.IsDisposing) Then Close = True : Exit Function

                Close = True
                Me.CloseFiles(_FSI, Nothing, Nothing)
                Me.CloseFiles(_FSP, Nothing, Nothing)
                _FileName = String.Empty
                _FullName = String.Empty
                _MaxDate = New Date(1900, 1, 1)
                _MinDate = New Date(1900, 1, 1)
                _ItemCount = -1
            Catch ex As Exception
                Close = False
            End Try
        End Function

        ''' <summary>
        ''' Reads index record IdxNr into a new KsSvrLogIndexItem through FromStream. On failure
        ''' Result is set to Nothing, so callers must test the return value before using Result.
        ''' Each successful call hands back a fresh object, so callers can keep earlier results.
        ''' </summary>
        Public Function GetIndexObj(IdxNr As Long, ByRef Result As KsSvrLogIndexItem) As Boolean
            Try
                GetIndexObj = True
                If (Me.IsDisposing Or Me.IsDisposed) Then GetIndexObj = False : Exit Function
                If (_FSI Is Nothing) Then GetIndexObj = False : Exit Function
                Result = New KsSvrLogIndexItem
                If (Result.FromStream(_FSI, IdxNr, _FileName)) Then
                    GetIndexObj = True
                Else
                    Result = Nothing
                    GetIndexObj = False
                End If
            Catch ex As Exception
                GetIndexObj = False
            End Try
        End Function

        '''<summary>Find the first index of a given Date (by binary search)</summary>
        Public Function GetFirstIndexOfDate(DateUTC As Date, ByRef Result As KsSvrLogIndexItem, ByRef Found As Boolean, ByRef FoundIDX As Long) As Boolean
            ' Returns True with Found set when an exact date match exists. It returns True with
            ' only FoundIDX and Result set when the nearest later record is used. It returns False
            ' only when a read fails or an exception occurs.
            Try
                GetFirstIndexOfDate = True

                Dim tmpObj As New KsSvrLogIndexItem
                Dim MinDate As New Date(0)
                Dim MaxDate As New Date(0)
                ' Despite its name, MinIdx holds the number of the last record, count minus one.
                Dim MinIdx As Long = Me.GetMaxItems - 1
                Found = False
                FoundIDX = -1

                'Erst mal das Min-Date der Datei holen
                If Not (tmpObj.FromStream(_FSI, 0, _FileName)) Then GetFirstIndexOfDate = False : Exit Function
                ' This date and MaxDate below come from the first and last index records, so the
                ' index must be in ascending date order for the range test and the search to hold.
                MinDate = tmpObj.DateUTC

                'Jetzt zum Vergleich das Max-Date der Datei holen
                If Not (tmpObj.FromStream(_FSI, MinIdx, _FileName)) Then GetFirstIndexOfDate = False : Exit Function
                MaxDate = tmpObj.DateUTC

                'Falls das gesuchte Date nicht innerhalb dieser Datein liegen kann, 
                If (MaxDate < DateUTC) Or (MinDate > DateUTC) Then
                    ' A date outside the file still counts as success: Found stays False, FoundIDX
                    ' stays -1 and Result is Nothing, which is how callers recognise "not in this
                    ' file".
                    Result = Nothing
                    GetFirstIndexOfDate = True
                    Exit Function
                End If

                'Man müsste nun ein Binary Search machen
                Dim i1 As Long = 0
                ' Both bounds are inclusive record numbers.
                Dim i2 As Long = MinIdx
                Dim i As Long = 0
                Dim chk As Long

                ' When the loop ends without an exact match, tmpObj holds the last record probed
                ' and chk its number; the fallback below starts walking from there.
                Do Until i1 >= i2

                    ' Midpoint by integer division, e.g. with 10 records the first probe is (0 +
                    ' 9) \ 2 = 4.
                    i = ((i1 + i2) \ 2)
                    chk = i
                    If Not (tmpObj.FromStream(_FSI, i, _FileName)) Then GetFirstIndexOfDate = False : Exit Function
                    'Falls das Datum übereinstimmt
                    If (tmpObj.DateUTC = DateUTC) Then
                        'Dann den Eintrag mit dem frühesten Datum vor diesem finden 
                        Do Until tmpObj.DateUTC <> DateUTC
                            ' Walks backward over equal dates. Example: records 3 to 5 match and
                            ' the hit is 4; chk goes to 3 (equal), then 2 (different), the loop
                            ' ends and record chk + 1 = 3 is taken.
                            chk -= 1
                            ' When every record down to 0 matches, chk becomes -1 and chk + 1 = 0
                            ' is the first record.
                            If (chk < 0) Then Exit Do
                            If Not (tmpObj.FromStream(_FSI, chk, _FileName)) Then _
                            GetFirstIndexOfDate = False : Exit Function
                        Loop
                        'Der letzte (also der um 1 tiefere) wäre der Richtige
                        If Not (tmpObj.FromStream(_FSI, chk + 1, _FileName)) Then GetFirstIndexOfDate = False : Exit Function
                        FoundIDX = chk + 1
                        ' Found is set only on this exact-match path.
                        Found = True
                        Result = tmpObj
                        GetFirstIndexOfDate = True
                        Exit Function
                    Else
                        ' The equal case is handled above, so exactly one bound moves here.
                        If (DateUTC < tmpObj.DateUTC) Then
                            i2 = i - 1
                        ElseIf (DateUTC > tmpObj.DateUTC) Then
                            i1 = i + 1
                        End If
                    End If
                Loop
                'Falls nicht gefunden, ermitteln, ob es einen findet, der zu dem gegebenen Datum passt, und dann den Ersten verwenden!
                If (Found = False) Then
                    ' The last probe may lie on either side of the wanted date, so the walk goes
                    ' backward or forward from it to the first record not earlier than DateUTC.
                    If (tmpObj.DateUTC > DateUTC) Then
                        'Das gefundene Datum ist größer als das gesuchte, daher zurück, um **minimal** ein kleineres und damit kleiner gleiches zu finden
                        Do Until (tmpObj.DateUTC < DateUTC)
                            ' Example: looking for 10:00 with the probe at 10:05 and the record
                            ' before it at 09:58, chk steps back one, finds the earlier date and
                            ' stops.
                            chk -= 1
                            If (chk < 0) Then Exit Do
                            If Not (tmpObj.FromStream(_FSI, chk, _FileName)) Then _
                            GetFirstIndexOfDate = False : Exit Function
                        Loop
                        ' Re-reads chk + 1, so Result holds the first record not earlier than DateUTC
                        ' rather than the earlier record where the walk stopped.
                        If Not (tmpObj.FromStream(_FSI, chk + 1, _FileName)) Then GetFirstIndexOfDate = False : Exit Function
                        ' FoundIDX is set while Found stays False, marking a nearest-later match
                        ' rather than an exact one.
                        FoundIDX = chk + 1
                        Result = tmpObj
                        GetFirstIndexOfDate = True
                        Exit Function

                    Else
                        'Nach dem letzten Eintrag suchen, der dem Datum entspricht!
                        Do Until tmpObj.DateUTC >= DateUTC
                            ' Example: looking for 10:00 with the probe at 09:58 and the next
                            ' record at 10:03, chk steps forward once and stops there.
                            chk += 1
                            If Not (tmpObj.FromStream(_FSI, chk, _FileName)) Then _
                        GetFirstIndexOfDate = False : Exit Function
                        Loop
                        ' FoundIDX and Result are only set when a record not earlier than DateUTC is
                        ' reached.
                        If (tmpObj.DateUTC >= DateUTC) Then
                            FoundIDX = chk
                            Result = tmpObj
                        End If
                        ' Succeeds with Found False even when no later record was reached.
                        GetFirstIndexOfDate = True
                        Exit Function

                    End If

                End If
            Catch ex As Exception
                GetFirstIndexOfDate = False
            End Try
        End Function

        '''<summary>Returns a DataLine from LogFile as a Raw-String</summary>
        Public Function GetDataLine(IdxNr As Int64, IsAdress As Boolean, ByRef Result As String) As Boolean
            ' IdxNr is an index record number or, with IsAdress True, a byte offset into the log.
            ' Both streams must be open even in address mode. The line is read byte by byte up to
            ' the first CR, LF or end of stream.
            Try
                GetDataLine = True
                Result = String.Empty
                If (Me.IsDisposing Or Me.IsDisposed) Then GetDataLine = False : Exit Function
                ' In address mode the index is not read, yet it must still be open.
                If (_FSI Is Nothing Or _FSP Is Nothing) Then GetDataLine = False : Exit Function

                Dim b As Integer
                Dim adr As Int64 = -1
                If (IsAdress) Then
                    adr = IdxNr
                Else
                    Dim idx As New KsSvrLogIndexItem
                    If (idx.FromStream(_FSI, IdxNr, _FileName)) Then
                        adr = idx.ProtocollAddress
                    Else
                        GetDataLine = False
                        Exit Function
                    End If
                End If
                ' Moves the shared log position; later readers set their own position before
                ' reading.
                _FSP.Position = adr
                Dim MS As New System.IO.MemoryStream
                ' Bytes "ab" CR LF give "ab"; reading stops at the CR, so the LF stays unread, and
                ' an empty line gives an empty string with True.
                Do
                    b = _FSP.ReadByte
                    If (b > -1) And (b <> &HA) And (b <> &HD) Then _
                    MS.WriteByte(b)
                Loop Until b < 0 Or b = &HA Or b = &HD

                ' Decoding once after all bytes are collected keeps multi-byte UTF-8 characters
                ' whole.
                Result = New UTF8Encoding().GetString(MS.ToArray)
                MS.Dispose()

            Catch ex As Exception
                Result = String.Empty
                GetDataLine = False
            End Try
        End Function

        ''' <summary>
        ''' Reads the raw line, takes the three-letter type code at characters 15 to 17, maps it to
        ''' a flag and parses the line into the matching entry class.
        ''' </summary>
        Public Function GetDataLine(IdxNr As Int64, IsAdress As Boolean, _
        ByRef Result As KsSvrLogEntryBase, ByRef ResultType As KsSvrLogItemTypes) As Boolean
            Try
                GetDataLine = True
                Result = Nothing
                ResultType = KsSvrLogItemTypes.Unknown
                Dim sLine As String = String.Empty
                Dim strT As String
                Dim iT As Integer

                If Not (Me.GetDataLine(IdxNr, IsAdress, sLine)) Then GetDataLine = False : Exit Function
                ' A line shorter than 18 characters throws here and ends in the Catch with False.
                strT = sLine.Substring(15, 3).ToUpper
                ' The code's position in _LogTypes minus one is the bit number, e.g. "WRN" at
                ' position 2 gives 1. An unknown code makes IndexOf return -1, giving -2.
                iT = Array.IndexOf(_LogTypes, strT) - 1
                If (iT < 0) Then
                    ResultType = KsSvrLogItemTypes.Unknown
                    GetDataLine = False
                    Exit Function
                End If

                ' Math.Pow returns a Double that is converted to the enum, e.g. bit number 1 gives
                ' 2. Only values equal to a listed member reach a typed case, and any other value
                ' falls to Case Else.
                ResultType = Math.Pow(2, iT)

                ' Each case builds its entry type and lets ProtLineInp parse the line; a parse
                ' failure returns False with Result left Nothing.
                Select Case ResultType
                    Case KsSvrLogItemTypes.Error
                        Dim le As New KsSvrLogEntryError
                        If Not (le.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = le
                        Exit Function

                    Case KsSvrLogItemTypes.Warning
                        Dim lw As New KsSvrLogEntryWarn
                        If Not (lw.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = lw
                        Exit Function

                    Case KsSvrLogItemTypes.Trafic
                        Dim lt As New KsSvrLogEntryTrafic
                        If Not (lt.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = lt
                        Exit Function

                    Case KsSvrLogItemTypes.Trace
                        Dim ltr As New KsSvrLogEntryTrace
                        If Not (ltr.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = ltr
                        Exit Function

                    Case KsSvrLogItemTypes.Connect
                        Dim lc As New KsSvrLogEntryConn
                        If Not (lc.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = lc
                        Exit Function

                    Case KsSvrLogItemTypes.Protocoll
                        Dim lp As New KsSvrLogEntryProt
                        If Not (lp.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = lp
                        Exit Function

                    Case KsSvrLogItemTypes.Infos
                        Dim li As New KsSvrLogEntryInfo
                        If Not (li.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = li
                        Exit Function

                    Case KsSvrLogItemTypes.Data
                        Dim ld As New KsSvrLogEntryData
                        If Not (ld.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = ld
                        Exit Function

                    Case KsSvrLogItemTypes.Times
                        Dim ltm As New KsSvrLogEntryTime
                        If Not (ltm.ProtLineInp(sLine)) Then GetDataLine = False : Exit Function
                        Result = ltm
                        Exit Function

                    Case Else
                        GetDataLine = False
                        Exit Function

                End Select

            Catch ex As Exception
                Result = Nothing
                GetDataLine = False
            End Try
        End Function

        ''' <summary>
        ''' Returns the matching raw text lines joined by line breaks. It reads the log sequentially
        ''' and uses the index only to find the first and last dates and a start address.
        ''' </summary>
        Public Function GetDataLines(StartUTC As DateTime, EndUTC As DateTime, SelFlgs As KsSvrLogItemTypes, _
        ByRef Result As String) As Boolean
            Try
                If (Me.IsDisposed Or Me.IsDisposing) Or (_FSI Is Nothing) Or (_FSP Is Nothing) Then GetDataLines = False : Exit Function
                GetDataLines = True
                Result = String.Empty

                Dim MinDate As New Date(0)
                Dim MaxDate As New Date(0)
                ' As in GetFirstIndexOfDate, MinIdx is the number of the last record.
                Dim MinIdx As Long = Me.GetMaxItems - 1
                Dim tmpIdx As KsSvrLogIndexItem = Nothing

                'Erst mal das Min-Date der Datei holen
                If Not (Me.GetIndexObj(0, tmpIdx)) Then GetDataLines = False : Exit Function
                MinDate = tmpIdx.DateUTC

                'Jetzt zum Vergleich das Max-Date der Datei holen
                If Not (Me.GetIndexObj(MinIdx, tmpIdx)) Then GetDataLines = False : Exit Function
                MaxDate = tmpIdx.DateUTC

                'Falls das gesuchte Interval nicht innerhalb dieser Datei liegen kann, falls also der höchste Wert niedriger
                'als der Beginn unseres gesuchten Intervals ist, oder der niedrigste größer als das Ende, dann kann die Datei gar nicht passen
                If (MaxDate < StartUTC Or MinDate > EndUTC) Then

                    ' A file whose dates do not overlap the range gives True with an empty Result.
                    GetDataLines = True
                    Exit Function

                End If

                'Die Datei könnte also passende Daten enthalten
                Dim dtmp As DateTime
                Dim s As String
                Dim sb As StringBuilder
                Dim sr As StreamReader

                ' When the file begins after StartUTC, scanning starts at byte 0 and no search is
                ' needed.
                If (MinDate > StartUTC) Then

                    _FSP.Position = 0
                    ' The reader is not disposed, because disposing a StreamReader also closes
                    ' _FSP. Its read-ahead buffer means _FSP.Position afterwards can lie past the
                    ' last line returned.
                    sr = New StreamReader(_FSP, New UTF8Encoding)
                    sb = New StringBuilder
                    s = String.Empty
                    dtmp = Nothing
                    'Suche beginnen
                    Do
                        s = sr.ReadLine
                        ' LineMatches sets dtmp even when the type filter rejects a line, so
                        ' filtered-out lines inside the range keep the scan going. Example: for
                        ' 10:00 to 11:00, a 10:30 line of an unselected type is skipped and an
                        ' 11:05 line ends the scan.
                        If (Me.LineMatches(s, StartUTC, EndUTC, SelFlgs, dtmp)) Then
                            sb.AppendLine(s)
                        Else
                            ' dtmp starts at DateTime.MinValue, so a first line whose date cannot
                            ' be parsed counts as earlier than StartUTC and ends the scan.
                            If (dtmp < StartUTC) Or (dtmp > EndUTC) Then Exit Do
                        End If
                    Loop Until s Is Nothing
                    Result = sb.ToString
                    Exit Function

                End If


                'Ist der Eintrag enthalten, dann Date-Binary Search von Anfang aus machen
                Dim tmpFound As Boolean = False
                Dim tmpFoundIDX As Int64 = -1
                Dim firstIdx As KsSvrLogIndexItem = Nothing
                ' Positions the scan at the first record not earlier than StartUTC. An approximate
                ' match (Found False) is used the same way as an exact one.
                If Not (Me.GetFirstIndexOfDate(StartUTC, firstIdx, tmpFound, tmpFoundIDX)) Then GetDataLines = False : Exit Function

                ' When the search gives no record, Result stays empty while the call still returns
                ' True.
                If (firstIdx IsNot Nothing) Then
                    _FSP.Position = firstIdx.ProtocollAddress
                    sr = New StreamReader(_FSP, New UTF8Encoding)
                    sb = New StringBuilder
                    s = String.Empty
                    dtmp = Nothing
                    'Suche beginnen
                    Do
                        s = sr.ReadLine
                        If (Me.LineMatches(s, StartUTC, EndUTC, SelFlgs, dtmp)) Then
                            sb.AppendLine(s)
                        Else
                            If (dtmp < StartUTC) Or (dtmp > EndUTC) Then Exit Do
                        End If
                    Loop Until s Is Nothing
                    Result = sb.ToString
                End If

            Catch ex As Exception
                Result = String.Empty
                GetDataLines = False
            End Try
        End Function

        ''' <summary>
        ''' Returns the matching index items rather than text, filtering by each record's date and
        ''' type; nothing is read from the log itself.
        ''' </summary>
        Public Function GetDataLines(StartUTC As DateTime, EndUTC As DateTime, SelFlgs As KsSvrLogItemTypes, _
            ByRef Result As Collection) As Boolean
            Try
                If (Me.IsDisposed Or Me.IsDisposing) Or (_FSI Is Nothing) Or (_FSP Is Nothing) Then GetDataLines = False : Exit Function
                GetDataLines = True
                Result = New Collection

                Dim MinDate As New Date(0)
                Dim MaxDate As New Date(0)
                Dim MinIdx As Long = Me.GetMaxItems - 1
                Dim tmpIdx As KsSvrLogIndexItem = Nothing

                'Erst mal das Min-Date der Datei holen
                If Not (Me.GetIndexObj(0, tmpIdx)) Then GetDataLines = False : Exit Function
                MinDate = tmpIdx.DateUTC

                'Jetzt zum Vergleich das Max-Date der Datei holen
                If Not (Me.GetIndexObj(MinIdx, tmpIdx)) Then GetDataLines = False : Exit Function
                ' Unlike the String overload, a file with no overlap with the range returns False
                ' here; callers treat that as "no items from this file".
                MaxDate = tmpIdx.DateUTC

                'Falls das gesuchte Interval nicht einmal von oder bis ungefähr innerhalb dieser Datei liegen kann, falls also der höchste Wert niedriger
                'als der Beginn unseres gesuchten Intervals ist, oder der niedrigste größer als das Ende, dann kann die Datei gar nicht passen
                If Not ((MinDate <= EndUTC) And (MaxDate >= StartUTC)) Then _
                GetDataLines = False : Exit Function

                'Die Datei könnte also passende Daten enthalten
                If (MinDate > StartUTC) Then

                    ' Sequential scan from record 0, used when the file begins after StartUTC.
                    For i As Int64 = 0 To MinIdx
                        ' GetIndexObj creates a new item on each call, so each entry added to
                        ' Result is a separate object.
                        If Not (Me.GetIndexObj(i, tmpIdx)) Then GetDataLines = False : Exit Function
                        If (Me.IndexMatches(tmpIdx, StartUTC, EndUTC, SelFlgs)) Then
                            'Falls passend, dann einfach hinzufügen
                            Result.Add(tmpIdx)
                        Else
                            ' Records are in date order, so the first record past EndUTC ends the
                            ' scan with success.
                            If (tmpIdx.DateUTC < StartUTC) Or (tmpIdx.DateUTC > EndUTC) Then GetDataLines = True : Exit Function
                        End If
                    Next i
                    Exit Function
                End If

                'Sonst Date-Binary Search von Anfang aus machen
                Dim tmpFound As Boolean = False
                Dim tmpFoundIDX As Int64 = -1
                If Not (Me.GetFirstIndexOfDate(StartUTC, tmpIdx, tmpFound, tmpFoundIDX)) Then GetDataLines = False : Exit Function

                ' Continues from the first record the search found up to the last record, stopping
                ' at the first one outside the range.
                For i As Int64 = tmpFoundIDX To MinIdx
                    If Not (Me.GetIndexObj(i, tmpIdx)) Then GetDataLines = False : Exit Function
                    If (Me.IndexMatches(tmpIdx, StartUTC, EndUTC, SelFlgs)) Then
                        'Falls passend, dann einfach hinzufügen
                        Result.Add(tmpIdx)
                    Else
                        'Falls die dateTime größer als EndTime ist, kann der Rest nicht mehr enthalten sein
                        If (tmpIdx.DateUTC < StartUTC) Or (tmpIdx.DateUTC > EndUTC) Then GetDataLines = True : Exit Function
                    End If
                Next i

            Catch ex As Exception
                Result = New Collection
                GetDataLines = False
            End Try
        End Function


        ''' <summary>
        ''' Collects index items for a range across a directory of period log files. It splits the
        ''' range into calendar months and passes each month to GetItemsOfMonth, which opens files
        ''' as it probes them.
        ''' </summary>
        Public Function GetDataLines(StartUTC As DateTime, EndUTC As DateTime, ProtDir As DirectoryInfo, LogExt As String, SelFlgs As KsSvrLogItemTypes, _
                                     ByRef Result As Collection) As Boolean
            Dim fnback As String = String.Empty
            Try
                GetDataLines = True
                ProtDir.Refresh()
                If Not (ProtDir.Exists) Then GetDataLines = False : Exit Function

                ' An empty extension defaults to ".TXT", the same default used by the helpers
                ' below.
                If String.IsNullOrEmpty(LogExt) = True Then LogExt = ".TXT"
                ' Swaps reversed bounds, so a start later than the end still gives the same range.
                If StartUTC > EndUTC Then Dim tmp As DateTime = StartUTC : StartUTC = EndUTC : EndUTC = tmp
                ' Probing reopens other files through OpenLog, so the file open on entry is
                ' remembered here and reopened in Finally.
                fnback = Me.CurrentFileFullName

                Dim IntervalDay As DateTime = StartUTC
                ' Last millisecond of StartUTC's month: a start in mid-month gives 23:59:59.999 on
                ' that month's last day, clipped to EndUTC.
                Dim IntervalDayEnd As DateTime = New DateTime(IntervalDay.Year, IntervalDay.Month, 1).AddMonths(1).AddMilliseconds(-1)
                If IntervalDayEnd > EndUTC Then IntervalDayEnd = EndUTC

                Result = New Collection
                Dim itemsM As New Collection

                ' After the first pass IntervalDay is the 1st of a month at midnight, so each pass
                ' covers exactly one calendar month.
                Do While IntervalDay <= EndUTC
                    ' GetItemsOfMonth replaces itemsM with a new collection on each successful
                    ' call, so items are not added twice.
                    If Me.GetItemsOfMonth(IntervalDay, IntervalDayEnd, ProtDir, LogExt, SelFlgs, itemsM) = True Then
                        For Each item As KsSvrLogIndexItem In itemsM
                            Result.Add(item)
                        Next
                    End If

                    IntervalDay = New DateTime(IntervalDay.Year, IntervalDay.Month, 1).AddMonths(1)
                    IntervalDayEnd = IntervalDay.AddMonths(1).AddMilliseconds(-1)
                    If IntervalDayEnd > EndUTC Then IntervalDayEnd = EndUTC

                Loop

            Catch ex As Exception
                Result = New Collection
                GetDataLines = False
            Finally
                ' Reopens the file that was open on entry, even after an exception. When none was
                ' open, the last file probed stays open.
                If (String.IsNullOrEmpty(fnback) = False) Then
                    Dim LogFile As FileInfo

                    Try
                        LogFile = New FileInfo(fnback)
                        Me.OpenLog(LogFile)
                    Catch fex As Exception
                    End Try
                End If
            End Try
        End Function

        ''' <summary>
        ''' Resolves the directory and file name to a FileInfo and passes it to the FileInfo
        ''' overload.
        ''' </summary>
        Public Function InfoOpen(FileName As String, DIR As String) As Boolean
            Try
                Dim di As New DirectoryInfo(DIR)
                Dim fi As New FileInfo(Path.Combine(di.FullName, FileName))
                InfoOpen = Me.InfoOpen(fi)

            Catch ex As Exception
                InfoOpen = False
            End Try

        End Function

        Public Function InfoOpen(FileName As String, DI As DirectoryInfo) As Boolean
            Try
                Dim fi As New FileInfo(Path.Combine(DI.FullName, FileName))
                InfoOpen = Me.InfoOpen(fi)

            Catch ex As Exception
                InfoOpen = False
            End Try

        End Function

        ''' <summary>
        ''' Opens an info file for reading, replacing any one already open.
        ''' </summary>
        Public Function InfoOpen(FI As FileInfo) As Boolean
            Try
                InfoOpen = True
                If (FI Is Nothing) Then InfoOpen = False : Exit Function
                FI.Refresh()
                If Not (FI.Exists) Then InfoOpen = False : Exit Function
                ' The directory is stored before InfoClose runs; InfoClose does not clear it, so
                ' later lookups of sibling files still find it.
                _DIInfo = FI.Directory
                Me.InfoClose()
                _FIInfo = FI
                ' Opened with FileShare.ReadWrite like the log streams, so the file can stay open
                ' for writing elsewhere.
                _FSInfo = _FIInfo.Open(FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Catch ex As Exception
                Me.CloseFiles(_FSInfo, Nothing, Nothing)
                _FIInfo = Nothing
                InfoOpen = False
            End Try
        End Function

        ''' <summary>
        ''' Closes the info stream and forgets the file, keeping _DIInfo for later InfoGetInfoObject
        ''' calls.
        ''' </summary>
        Public Function InfoClose() As Boolean
            Try
                InfoClose = True
                Me.CloseFiles(_FSInfo, Nothing, Nothing)
                _FIInfo = Nothing
            Catch ex As Exception
                InfoClose = False
            End Try
        End Function

        ''' <summary>
        ''' Reads the info record for one index item. An info file must already be open. When
        ''' Idx.FileName differs from it, the file of that name in _DIInfo is opened first and
        ''' replaces the current one.
        ''' </summary>
        Public Function InfoGetInfoObject(Idx As KsSvrLogIndexItem, ByRef Info As KsSvrLogInfoItem) As Boolean
            Try
                InfoGetInfoObject = True

                If (_FSInfo Is Nothing) Then InfoGetInfoObject = False : Exit Function
                ' The comparison is a case-insensitive suffix test, e.g. an open path ending in
                ' \X.TXT matches an index FileName of "x.txt".
                If Not (_FIInfo.FullName.ToUpper.EndsWith(Idx.FileName.ToUpper)) Then
                    Dim fi As New FileInfo(Path.Combine(_DIInfo.FullName, Idx.FileName))
                    If Not (Me.InfoOpen(fi)) Then InfoGetInfoObject = False : Exit Function
                End If
                Info = New KsSvrLogInfoItem
                InfoGetInfoObject = Info.FromStream(_FSInfo, Idx)

            Catch ex As Exception
                InfoGetInfoObject = False
            End Try
        End Function

        ''' <summary>
        ''' Items whose info cannot be read are skipped, so Infos can be shorter than IdxColl and
        ''' positions in the two collections need not line up.
        ''' </summary>
        Public Function InfoGetInfoObject(IdxColl As Collection, ByRef Infos As Collection) As Boolean
            Try
                InfoGetInfoObject = True
                If (_FSInfo Is Nothing) Then InfoGetInfoObject = False : Exit Function
                Dim info As KsSvrLogInfoItem = Nothing
                Infos = New Collection

                For Each tmpIdx As KsSvrLogIndexItem In IdxColl
                    ' The single-item overload assigns a new KsSvrLogInfoItem on each call, so
                    ' reusing info does not make entries share one object.
                    If (Me.InfoGetInfoObject(tmpIdx, info)) Then
                        Infos.Add(info)
                    End If
                Next

            Catch ex As Exception
                InfoGetInfoObject = False
            End Try
        End Function
#End Region


#Region "Private Functions"

        ''' <summary>
        ''' Tests a raw line against the range and type filter using fixed columns: type code at 15
        ''' to 17, zone marker at 21 to 23, timestamp at 27 to 49. EntryDate is set before the type
        ''' check, so callers get the date even for lines rejected by type.
        ''' </summary>
        Private Function LineMatches(Line As String, StartUTC As DateTime, EndUTC As DateTime, SelFlgs As KsSvrLogItemTypes, _
        ByRef EntryDate As DateTime) As Boolean
            Try
                LineMatches = False
                ' Nothing marks end of stream in the readers above; EntryDate then keeps its
                ' previous value.
                If (Line Is Nothing) Then LineMatches = False : Exit Function

                Dim strT As String = Line.Substring(15, 3).ToUpper
                Dim strU As String = Line.Substring(21, 3)
                Dim strD As String = Line.Substring(27, 23)
                If (strU = "UTC") Then
                    ' The exact pattern with the invariant culture means a different separator or
                    ' missing milliseconds throws, and the Catch returns False.
                    EntryDate = Date.ParseExact(strD, "dd/MM/yyyy HH:mm:ss.fff", _CIinvar)
                Else
                    ' A marker other than "UTC" is taken as local time and converted to UTC before
                    ' the comparison.
                    EntryDate = Date.ParseExact(strD, "dd/MM/yyyy HH:mm:ss.fff", _CIinvar).ToUniversalTime
                End If
                If (EntryDate < StartUTC) Or (EntryDate > EndUTC) Then LineMatches = False : Exit Function

                LineMatches = Me.TypeIsSelected(strT, SelFlgs)
            Catch ex As Exception
                LineMatches = False
            End Try
        End Function

        ''' <summary>
        ''' Index counterpart of LineMatches: both range bounds are inclusive, and the type code
        ''' comes from the index record instead of the text.
        ''' </summary>
        Private Function IndexMatches(IdxObj As KsSvrLogIndexItem, StartUTC As DateTime, EndUTC As DateTime, SelFlgs As KsSvrLogItemTypes) As Boolean
            Try
                IndexMatches = False
                If (IdxObj Is Nothing) Then IndexMatches = False : Exit Function
                If Not ((IdxObj.DateUTC >= StartUTC) And (IdxObj.DateUTC <= EndUTC)) Then IndexMatches = False : Exit Function

                IndexMatches = Me.TypeIsSelected(IdxObj.Type, SelFlgs)
            Catch ex As Exception
                IndexMatches = False
            End Try
        End Function

        ''' <summary>
        ''' Start and end must lie in one calendar month. It probes yyyy_Year, then a half-year file
        ''' (S01 for January to June, S02 otherwise), then a quarter file, then yyyy_Mmm, with the
        ''' extension appended. The first existing file answers the whole month; without one, the
        ''' month is split into days.
        ''' </summary>
        Private Function GetItemsOfMonth(StartUTC As DateTime, EndUTC As DateTime, ProtDir As DirectoryInfo, LogExt As String, SelFlgs As KsSvrLogItemTypes, _
                                     ByRef Result As Collection) As Boolean
            Try
                GetItemsOfMonth = True
                ProtDir.Refresh()
                If Not (ProtDir.Exists) Then GetItemsOfMonth = False : Exit Function
                If Not ((StartUTC.Year = EndUTC.Year) And (StartUTC.Month = EndUTC.Month)) Then GetItemsOfMonth = False : Exit Function

                If String.IsNullOrEmpty(LogExt) = True Then LogExt = ".TXT"

                Dim fname As String
                Dim intYear As Integer = StartUTC.Year
                Dim intMonth As Integer = StartUTC.Month

                fname = intYear.ToString("0000") & "_Year" & LogExt
                Dim fil As New FileInfo(Path.Combine(ProtDir.FullName, fname))
                If (fil.Exists) Then
                    ' The OpenLog result is not checked; if opening fails, GetDataLines finds the
                    ' streams missing and returns False.
                    Me.OpenLog(fil)
                    GetItemsOfMonth = Me.GetDataLines(StartUTC, EndUTC, SelFlgs, Result)
                    Exit Function
                End If

                ' Months 1 to 6 belong to S01, months 7 to 12 to S02.
                If (intMonth < 7) Then
                    fname = intYear.ToString("0000") & "_S01" & LogExt
                Else
                    fname = intYear.ToString("0000") & "_S02" & LogExt
                End If
                fil = New FileInfo(Path.Combine(ProtDir.FullName, fname))
                If (fil.Exists) Then
                    Me.OpenLog(fil)
                    GetItemsOfMonth = Me.GetDataLines(StartUTC, EndUTC, SelFlgs, Result)
                    Exit Function
                End If

                Select Case intMonth
                    Case 1, 2, 3
                        fname = intYear.ToString("0000") & "_Q01" & LogExt
                    Case 4, 5, 6
                        fname = intYear.ToString("0000") & "_Q02" & LogExt
                    Case 7, 8, 9
                        fname = intYear.ToString("0000") & "_Q03" & LogExt
                    Case 10, 11, 12
                        fname = intYear.ToString("0000") & "_Q04" & LogExt
                End Select
                fil = New FileInfo(Path.Combine(ProtDir.FullName, fname))
                If (fil.Exists) Then
                    Me.OpenLog(fil)
                    GetItemsOfMonth = Me.GetDataLines(StartUTC, EndUTC, SelFlgs, Result)
                    Exit Function
                End If

                fname = intYear.ToString("0000") & "_M" & intMonth.ToString("00") & LogExt
                fil = New FileInfo(Path.Combine(ProtDir.FullName, fname))
                If (fil.Exists) Then
                    Me.OpenLog(fil)
                    GetItemsOfMonth = Me.GetDataLines(StartUTC, EndUTC, SelFlgs, Result)
                    Exit Function
                End If

                Dim IntervalDay As DateTime = StartUTC
                ' The first day runs from StartUTC to 23:59:59.999 of that day, clipped to EndUTC.
                Dim IntervalDayEnd As DateTime = StartUTC.Date.AddDays(1).AddMilliseconds(-1)
                If IntervalDayEnd > EndUTC Then IntervalDayEnd = EndUTC


                Result = New Collection
                Dim itemsD As New Collection

                ' Comparing dates only includes the last, possibly partial, day.
                Do While IntervalDay.Date <= EndUTC.Date
                    If Me.GetItemsOfDay(IntervalDay, IntervalDayEnd, ProtDir, LogExt, SelFlgs, itemsD) = True Then
                        For Each item As KsSvrLogIndexItem In itemsD
                            Result.Add(item)
                        Next
                    End If

                    ' Later days start at midnight and end one millisecond before the next
                    ' midnight.
                    IntervalDay = IntervalDay.Date.AddDays(1)
                    IntervalDayEnd = IntervalDay.AddDays(1).AddMilliseconds(-1)
                    If IntervalDayEnd > EndUTC Then IntervalDayEnd = EndUTC

                Loop

            Catch ex As Exception
                Result = New Collection
                GetItemsOfMonth = False
            End Try
        End Function

        ''' <summary>
        ''' Start and end must fall on the same date. It first tries a day file named year, month
        ''' and D plus day, then falls back to one file per hour.
        ''' </summary>
        Private Function GetItemsOfDay(StartUTC As DateTime, EndUTC As DateTime, ProtDir As DirectoryInfo, LogExt As String, SelFlgs As KsSvrLogItemTypes, _
                                       ByRef Result As Collection) As Boolean
            Try
                GetItemsOfDay = True
                If Not (StartUTC.Date = EndUTC.Date) Then GetItemsOfDay = False : Exit Function
                ProtDir.Refresh()
                If Not (ProtDir.Exists) Then GetItemsOfDay = False : Exit Function
                If String.IsNullOrEmpty(LogExt) = True Then LogExt = ".TXT"

                Dim fname As String
                ' The escaped underscores and literal D in the format strings give names such as
                ' "..._03_D05.TXT" for month 3, day 5.
                fname = StartUTC.Year.ToString("0000\_") & StartUTC.Month.ToString("00\_") & StartUTC.Day.ToString("\D00") & LogExt
                Dim fil As New FileInfo(Path.Combine(ProtDir.FullName, fname))
                If (fil.Exists) Then
                    Me.OpenLog(fil)
                    GetItemsOfDay = Me.GetDataLines(StartUTC, EndUTC, SelFlgs, Result)
                    Exit Function
                End If

                Dim IntervalHour As DateTime
                Result = New Collection
                Dim itemsH As New Collection


                ' Truncating to the whole hour makes the start hour's file count even when
                ' StartUTC lies mid-hour.
                IntervalHour = New DateTime(StartUTC.Year, StartUTC.Month, StartUTC.Day, StartUTC.Hour, 0, 0)

                Do While IntervalHour <= EndUTC

                    fname = IntervalHour.Year.ToString("0000\_") & IntervalHour.Month.ToString("00\_") & IntervalHour.Day.ToString("00\_") & _
                        IntervalHour.Hour.ToString("00") & LogExt
                    fil = New FileInfo(Path.Combine(ProtDir.FullName, fname))

                    If (fil.Exists) Then
                        Me.OpenLog(fil)
                        ' Each hour file is queried with the full StartUTC to EndUTC range, not
                        ' only its own hour; GetDataLines returns a new itemsH each time.
                        If Me.GetDataLines(StartUTC, EndUTC, SelFlgs, itemsH) = True Then
                            For Each item As KsSvrLogIndexItem In itemsH
                                Result.Add(item)
                            Next
                        End If
                    End If

                    ' The loop ends after the hour containing EndUTC, e.g. an end of 14:20 makes
                    ' 14:00 the last hour probed.
                    IntervalHour = IntervalHour.AddHours(1)
                Loop

            Catch ex As Exception
                Result = New Collection
                GetItemsOfDay = False
            End Try
        End Function


        ''' <summary>
        ''' Counts whole index records, for example 300 \ 30 = 10 and 299 \ 30 = 9.
        ''' With no index stream open the Catch returns -1.
        ''' </summary>
        Private Function GetMaxItems() As Int64
            Try
                GetMaxItems = _FSI.Length \ cIndexLen
            Catch ex As Exception
                GetMaxItems = -1
            End Try
        End Function

        ''' <summary>
        ''' Shuts down a writer, a reader and a stream in that order. Each step has its own Try, so
        ''' one failure does not skip the rest; callers pass Nothing for parts they do not have.
        ''' </summary>
        Private Sub CloseFiles(ByRef FS As FileStream, ByRef SR As StreamReader, ByRef SW As StreamWriter)
            Try
                If (SW IsNot Nothing) Then
                    With SW
                        Try : .Flush()
                        Catch ex As Exception
                        End Try
                        Try : .Close()
                        Catch ex As Exception
                        End Try
                        Try : .Dispose()
                        Catch ex As Exception
                        End Try
                    End With
                End If

                If (SR IsNot Nothing) Then
                    With SR
                        Try : .Close()
                        Catch ex As Exception
                        End Try
                        Try : .Dispose()
                        Catch ex As Exception
                        End Try
                    End With
                End If

                If (FS IsNot Nothing) Then
                    With FS
                        Try
                            ' Flush is attempted only on writable streams; the streams opened in
                            ' this class are read-only.
                            If (.CanWrite) Then .Flush()
                        Catch ex As Exception
                        End Try
                        Try : .Close()
                        Catch ex As Exception
                        End Try
                        Try : .Dispose()
                        Catch ex As Exception
                        End Try
                    End With
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Checks one type number against the flag set, e.g. N = 3 gives bit 8, and SelFlgs 12
        ''' selects it because 8 And 12 = 8.
        ''' </summary>
        Private Function IsSelected(N As Integer, SelFlgs As KsSvrLogItemTypes) As Boolean
            Try
                N = Math.Pow(2, N)
                IsSelected = (((N) And SelFlgs) = N)
            Catch ex As Exception
                IsSelected = False
            End Try
        End Function

        ''' <summary>
        ''' Maps a type code to its bit and checks it against SelFlgs. Trimming and upper-casing
        ''' first make " err" match "ERR".
        ''' </summary>
        Private Function TypeIsSelected(Typ As String, SelFlgs As KsSvrLogItemTypes) As Boolean
            Try
                Dim I As Integer = -1
                Dim J As Integer

                Typ = Typ.Trim.ToUpper
                For J = _LogTypes.GetLowerBound(0) To _LogTypes.GetUpperBound(0)
                    If (Typ.Equals(_LogTypes(J))) Then
                        ' Position minus one is the bit number, e.g. "ERR" at position 1 gives bit
                        ' 0, value 1. The empty entry at position 0 gives -1, so a blank type is
                        ' never selected.
                        I = J - 1
                        Exit For
                    End If
                Next J
                If (I < 0) Then TypeIsSelected = False : Exit Function

                ' Math.Pow returns a Double, which is converted back to Integer before the And
                ' test.
                I = Math.Pow(2, I)
                TypeIsSelected = (((I) And SelFlgs) = I)
            Catch ex As Exception
                TypeIsSelected = False
            End Try
        End Function

#End Region

#Region "IDisposable Support"
        ''' <summary>
        ''' Set after the first Dispose; OpenLog, Close and the index methods check it and do
        ''' nothing afterwards.
        ''' </summary>
        Private disposedValue As Boolean = False        ' Redundante Aufrufe ermitteln
        ''' <summary>
        ''' Set in Dispose only after Close has run, because Close returns early once this flag is
        ''' True.
        ''' </summary>
        Private _Disposing As Boolean = False

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                ' Close runs before _Disposing is set, so it still releases the log and index
                ' streams.
                Me.Close()
                _Disposing = True
                Me.CloseFiles(_FSInfo, Nothing, Nothing)
                _FIInfo = Nothing
            End If
            ' Set on every call, so repeated Dispose calls skip the cleanup block.
            Me.disposedValue = True
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            ' SuppressFinalize is called even though no finalizer is declared in this class, so a
            ' derived class's finalizer is not run after an explicit Dispose.
            GC.SuppressFinalize(Me)
        End Sub
        ReadOnly Property IsDisposed As Boolean
            Get
                Return Me.disposedValue
            End Get
        End Property
        ReadOnly Property IsDisposing As Boolean
            Get
                Return _Disposing
            End Get
        End Property
#End Region

    End Class

End Namespace
