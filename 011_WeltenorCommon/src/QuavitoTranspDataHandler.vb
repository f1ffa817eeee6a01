' Manages one file made of a fixed-width text header followed by CRLF-terminated data lines,
' keeping it open exclusively through a single FileStream. OpenFile creates, truncates or opens
' the file, retrying if that fails, and then writes a fresh header or reads the existing one. The
' add methods append data, raise the header's change counter, stamp the current time and rewrite
' the header in place. RecalcHash stores a SHA-1 of the data area in the first header line. Data
' is read with ReadAllData, or line by line with ReadNextLine or ReadNextEntry after SetToStart.
' Failures are mostly reported through return values and LastException rather than thrown.
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Public Class QuavitoTranspDataHandler
  Implements IDisposable

#Region " Custom Types "
#End Region

#Region " Constants "
  ''' <summary>
  ''' Byte offset of the first data line. WriteHeader emits one line of 254 characters and four
  ''' lines of 30, each followed by a two-character line break, so 256 + 4 × 32 = 384. This holds
  ''' only while no header value is longer than its padded width, and only because code page 1252
  ''' writes one byte per character.
  ''' </summary>
  Private Const cFileDataStart As Long = 384&
  Private Const cFileFormatVers As String = "1.0.0.0"
#End Region

#Region " Declarations "

  ' CodePage 1-Byte/Zeichen
  Private _Enc As Encoding = Encoding.GetEncoding(1252)

  ''' <summary>
  ''' The one open handle; Nothing means closed, and FileIsOpen checks exactly that.
  ''' </summary>
  Private _FS As FileStream
  ''' <summary>
  ''' Most public methods reset this to Nothing on entry, so it only describes the most recent call.
  ''' </summary>
  Private _LastExcp As Exception

  ''' <summary>
  ''' Five header slots: 0 the Base64 hash, 1 the format version, 2 the change counter, 3 the
  ''' last-change time in de-DE format, 4 a dash separator.
  ''' </summary>
  Private _HdrLines(4) As String
  Private _FileName As String = String.Empty
  ''' <summary>
  ''' Override and _Create keep the last OpenFile arguments, so the parameterless OpenFile can
  ''' reopen the same file with the same mode.
  ''' </summary>
  Private _Override As Boolean = False
  Private _Create As Boolean = False

  ''' <summary>
  ''' Each open attempt is retried up to this many times, sleeping a random 0 to _MaxWaitTime − 1
  ''' milliseconds between tries.
  ''' </summary>
  Private _Retries As Integer = 10
  Private _MaxWaitTime As Integer = 200

#End Region

#Region " Events "
#End Region

#Region " Ctor/Dtor "
  Public Sub New()
    ' default für Zeilen 1 & 2 initialisieren
    _HdrLines(1) = cFileFormatVers
  End Sub

  ''' <summary>
  ''' Unlike the OpenFile overloads, this constructor throws when opening fails, so a constructed
  ''' instance always holds an open file.
  ''' </summary>
  Public Sub New(ByVal FileName As String, ByVal Create As Boolean, ByVal Override As Boolean)
    ' default für Zeilen 1 & 2 initialisieren
    _HdrLines(1) = cFileFormatVers
    If Not OpenFile(FileName, Create, Override) Then Throw New FieldAccessException("Die Datei """ & FileName & """ konnte nicht geöffnet werden")
  End Sub

  Private disposedValue As Boolean = False        ' So ermitteln Sie überflüssige Aufrufe

  ''' <summary>
  ''' Flush, Close and Dispose are wrapped separately so that a failure in one still lets the handle
  ''' be released and cleared; errors are swallowed. disposedValue is set even when no stream was
  ''' open.
  ''' </summary>
  Protected Overridable Sub Dispose(ByVal disposing As Boolean)
    If Not Me.disposedValue Then
      If disposing Then
      End If

      If _FS IsNot Nothing Then
        Try
          ' Daten schreiben/Puffer leeren
          _FS.Flush()
          ' und Datei schließen
          _FS.Close()
        Catch ex As Exception
        End Try
        Try
          ' schließlich die Ressourcen freigeben
          _FS.Dispose()
        Catch ex As Exception
        End Try
        _FS = Nothing
      End If
    End If
    Me.disposedValue = True
  End Sub

  Public Sub Dispose() Implements IDisposable.Dispose
    ' Ändern Sie diesen Code nicht. Fügen Sie oben in Dispose(ByVal disposing As Boolean) Bereinigungscode ein.
    Dispose(True)
    GC.SuppressFinalize(Me)
  End Sub

#End Region

#Region " Properties "

  ''' <summary>
  ''' EOF and the read and write methods depend on this being True.
  ''' </summary>
  Public ReadOnly Property FileIsOpen() As Boolean
    Get
      Return _FS IsNot Nothing
    End Get
  End Property

  Public ReadOnly Property HasException() As Boolean
    Get
      Return Not _LastExcp Is Nothing
    End Get
  End Property

  Public ReadOnly Property LastException() As Exception
    Get
      Return _LastExcp
    End Get
  End Property

  Public ReadOnly Property FileName() As String
    Get
      Return _FileName
    End Get
  End Property

  ''' <summary>
  ''' Concatenating with String.Empty turns an unset slot (Nothing) into "" before Trim is applied.
  ''' </summary>
  Public ReadOnly Property FileHash() As String
    Get
      Return (String.Empty & _HdrLines(0)).Trim
    End Get
  End Property

  Public ReadOnly Property FileFormatVers() As String
    Get
      Return (String.Empty & _HdrLines(1)).Trim
    End Get
  End Property

  ''' <summary>
  ''' Returns -1 when slot 2 is empty or not a number, for example before any header has been read.
  ''' </summary>
  Public ReadOnly Property FileVersion() As Integer
    Get
      Dim iVal As Integer = -1
      If Int32.TryParse(CStr((String.Empty & _HdrLines(2)).Trim), iVal) Then
        Return iVal
      Else
        Return -1
      End If
    End Get
  End Property

  Public ReadOnly Property LastDataChange() As DateTime
    Get
      Dim dVal As DateTime
      ' Slot 3 is always written with the de-DE culture, so it is parsed with the same culture.
      ' 1/1/1900 signals that the value is missing or cannot be parsed.
      If DateTime.TryParse(CStr(_HdrLines(3)), Globalization.CultureInfo.CreateSpecificCulture("de-DE"), Globalization.DateTimeStyles.None, dVal) Then Return dVal
      Return #1/1/1900#
    End Get
  End Property

  Public ReadOnly Property EOF() As Boolean
    Get
      ' A closed file counts as at its end.
      If FileIsOpen Then
        Return (_FS.Position >= _FS.Length)
      Else
        Return True
      End If
    End Get
  End Property
#End Region

#Region " Public Methods "

  ''' <summary>
  ''' Returns False when a file is already open or no file name is stored. The last case falls out
  ''' of the If and returns the Boolean default. With _Create set, a missing file still counts as
  ''' openable.
  ''' </summary>
  Public Function CanOpen() As Boolean
    Try
      If FileIsOpen Then Return False
      If _FileName.Trim.Length > 0 Then
        If Not _Create Then
          Return New FileInfo(_FileName).Exists
        Else
          Return True
        End If
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Reuses the stored name and flags; after CloseFile(True) clears them, CanOpen fails and this
  ''' returns False.
  ''' </summary>
  Public Function OpenFile() As Boolean
    Try
      _LastExcp = Nothing
      If Not FileIsOpen And CanOpen() Then
        Return OpenFile(_FileName, _Create, _Override)
      Else
        Return False
      End If
    Catch ex As Exception
      _LastExcp = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Takes one of three paths. A missing file is created only when Create is set. An existing file
  ''' is truncated when Override is set, or else opened as it is. A new or truncated file gets a
  ''' fresh header, while an opened one has its header read into _HdrLines. FileShare.None keeps the
  ''' file locked against other handles until CloseFile or Dispose.
  ''' </summary>
  Public Function OpenFile(ByVal FileName As String, ByVal Create As Boolean, ByVal Override As Boolean) As Boolean

    Try
      OpenFile = True
      _LastExcp = Nothing
      Dim HasError As Boolean = False
      If FileIsOpen Then Return False
      Try
        '' "leere" Parameter abfangen
        _FileName = (String.Empty & FileName).Trim

        ' Ist der Dateiname leer?
        If _FileName.Length < 1 Then Return False

        ' Parameter puffern
        _Create = Create
        _Override = Override

        Dim FI As FileInfo = New FileInfo(FileName)
        If Not FI.Exists Then
          ' Datei existiert nicht
          If Not Create Then
            ' Das Öffnen soll nicht erzeugen
            Return False
          End If
          ' Ist der Pfad der Datei schon angelegt?
          ' Dafür sorgen...
          If Not FI.Directory.Exists Then FI.Directory.Create()
          ' A held lock or other open error is retried. The loop ends either when the stream
          ' exists or after _Retries failed attempts, 10 by default.
          Dim RetryCntr As Integer = _Retries
          Do
            Try
              _FS = New FileStream(FileName, IO.FileMode.OpenOrCreate, IO.FileAccess.ReadWrite, FileShare.None)
            Catch ex As Exception
              RetryCntr -= 1
              Dim DtNow As DateTime = Now
              ' The seed is the low 32 bits of the current tick count, so tries made in different
              ' ticks draw different sleep lengths.
              Dim RndTime As New Random(BitConverter.ToInt32(BitConverter.GetBytes(DtNow.Ticks), 0))
              System.Threading.Thread.Sleep(RndTime.Next(_MaxWaitTime))
            End Try
          Loop Until RetryCntr = 0 Or _FS IsNot Nothing
          ' At this point the file is empty, so InitHeader followed by WriteHeader lays down the
          ' 384-byte header before any data.
          If _FS IsNot Nothing Then
            ' Datei neu angelegt
            InitHeader()
            WriteHeader()
          Else
            ' Datei neu konnte nicht angelegt werden
            Return False
          End If
        Else
          ' Datei existiert
          If Override Then
            ' Existierende Datei überschreiben
            Dim RetryCntr As Integer = _Retries
            Do
              Try
                ' Immer FileAccess.ReadWrite verwenden!!!
                _FS = New FileStream(FileName, IO.FileMode.Truncate, IO.FileAccess.ReadWrite, FileShare.None)
              Catch ex As Exception
                RetryCntr -= 1
                Dim DtNow As DateTime = Now
                Dim RndTime As New Random(BitConverter.ToInt32(BitConverter.GetBytes(DtNow.Ticks), 0))
                System.Threading.Thread.Sleep(RndTime.Next(_MaxWaitTime))
              End Try
            Loop Until RetryCntr = 0 Or _FS IsNot Nothing
            If _FS IsNot Nothing Then
              ' Datei überschrieben
              InitHeader()
              WriteHeader()
            Else
              ' Datei konnte nicht überschrieben werden
              Return False
            End If
          Else
            ' Existierende Dateiöffnen
            Dim RetryCntr As Integer = _Retries
            Do
              Try
                ' Immer FileAccess.ReadWrite verwenden!!!
                _FS = New FileStream(FileName, IO.FileMode.Open, IO.FileAccess.ReadWrite, FileShare.None)
              Catch ex As Exception
                RetryCntr -= 1
                Dim DtNow As DateTime = Now
                Dim RndTime As New Random(BitConverter.ToInt32(BitConverter.GetBytes(DtNow.Ticks), 0))
                System.Threading.Thread.Sleep(RndTime.Next(_MaxWaitTime))
              End Try
            Loop Until RetryCntr = 0 Or _FS IsNot Nothing
            ' ReadHeader restores the stream position, so the position stays at 0 after opening;
            ' callers should use SetToStart before reading lines.
            If _FS IsNot Nothing Then
              ' Datei geöffnet
              ' Header einlesen
              ReadHeader()

            Else
              ' Datei konnte nicht geöffnet werden
              Return False
            End If
          End If
        End If
      Catch ex As Exception
        ' The Finally block below closes and clears a stream opened before the error, so a failed
        ' open never leaves the file locked.
        HasError = True
        OpenFile = False
        _LastExcp = ex
      Finally
        If HasError Then
          ' Fehlerbehandlung
          If _FS IsNot Nothing Then
            ' Datei muss geschlossen werden!
            Try
              _FS.Close()
            Catch ex As Exception
            End Try
            Try
              _FS.Dispose()
            Catch ex As Exception
            End Try
            _FS = Nothing
          End If
        End If
      End Try
    Catch ex As Exception
      _LastExcp = ex
    End Try
  End Function

  Public Function CloseFile() As Boolean
    Return CloseFile(False)
  End Function

  ''' <summary>
  ''' Returns False when nothing is open. With ClearParams the stored name, flags and header slots 0
  ''' to 3 are reset, so the parameterless OpenFile cannot reopen the file afterwards.
  ''' </summary>
  Public Function CloseFile(ByVal ClearParams As Boolean) As Boolean
    Dim IsOk As Boolean = True
    Try
      _LastExcp = Nothing
      If Not FileIsOpen Then Return False
      If ClearParams Then
        _FileName = String.Empty
        _Create = False
        _Override = False
        _HdrLines(0) = String.Empty
        _HdrLines(1) = cFileFormatVers
        _HdrLines(2) = String.Empty
        _HdrLines(3) = String.Empty
      End If
      Try
        _FS.Close()
        Try
          _FS.Dispose()
          _FS = Nothing
        Catch ex As Exception
          IsOk = False
          _LastExcp = ex
        End Try
      Catch ex As Exception
        IsOk = False
        _LastExcp = ex
      End Try
      ' _FS is cleared only when closing raised no exception.
      If _LastExcp Is Nothing Then _FS = Nothing
    Catch ex As Exception
      IsOk = False
      _LastExcp = ex
    End Try
    Return IsOk
  End Function

  Public Function AddData(ByVal Data As QuavitoTranspDataEntry) As Boolean
    Return AddDataLine(Data.ToFileString(), False)
  End Function

  Public Function AddData(ByVal Data As QuavitoTranspDataEntry, ByVal RecalcHash As Boolean) As Boolean
    Return AddDataLine(Data.ToFileString(), RecalcHash)
  End Function

  Public Function AddDataLine(ByVal DataLine As String) As Boolean
    Return AddDataLine(DataLine, False)
  End Function

  ''' <summary>
  ''' Appends one line and updates the header in a fixed order. The header is first reloaded from
  ''' disk, then the line is written at the end. Next the counter is raised, for example from 4 to
  ''' 5, and the time is stamped. The header is rewritten and, if requested, the hash is recomputed.
  ''' Without RecalcHash the stored hash no longer matches the data.
  ''' </summary>
  Public Function AddDataLine(ByVal DataLine As String, ByVal RecalcHash As Boolean) As Boolean
    Try
      _LastExcp = Nothing
      AddDataLine = True
      If Not FileIsOpen Then Return False
      '' die Header-Infos aktualisieren
      '' Header(Version) erhöhen, Date auf NOW setzen
      ReadHeader()
      ' Int32.Parse accepts the trailing padding spaces from the file. A non-numeric counter
      ' throws, which is caught below and returns False before anything is written.
      Dim iVers As Integer = Int32.Parse(_HdrLines(2))
      ' The CRLF ending matches what ReadNextLine assumes when it skips past a line, which is its
      ' length plus 2 bytes.
      Dim ByteSeq() As Byte = _Enc.GetBytes(DataLine & Chr(13) & Chr(10))
      ' Ans Ende der Datei gehen...
      _FS.Position = _FS.Length
      ' Datenzeile schreiben...
      _FS.Write(ByteSeq, 0, ByteSeq.Length)
      ' Flush
      _FS.Flush()
      ' Header (Version und "LastEdit") aktualisieren....
      iVers += 1
      _HdrLines(2) = iVers.ToString
      _HdrLines(3) = Now.ToString(Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
      If WriteHeader() Then
        ' ggf. Hash neu berechnen....
        If RecalcHash Then
          Dim RetVal As Boolean = False
          Me.RecalcHash(True, RetVal)
          Return RetVal
        End If
      Else
        Return False
      End If
    Catch ex As Exception
      _LastExcp = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Parses every data line from offset 384 into entries. Lines whose parsing throws are skipped
  ''' silently. Entries flagged IsDelete are included only when ReadAll is True.
  ''' </summary>
  Public Function ReadAllData(ByVal ReadAll As Boolean, ByRef IsOk As Boolean) As Microsoft.VisualBasic.Collection
    Try
      _LastExcp = Nothing
      IsOk = True
      ReadAllData = New Microsoft.VisualBasic.Collection
      If Not FileIsOpen Then
        IsOk = False
        Return New Microsoft.VisualBasic.Collection
      End If
      ' an den Datenanfang gehen...
      _FS.Position = cFileDataStart
      ' The reader buffers ahead, so afterwards _FS.Position is not just past the last line read;
      ' call SetToStart before ReadNextLine or ReadNextEntry.
      Dim SR As StreamReader = New StreamReader(_FS, _Enc)
      Dim Data As QuavitoTranspDataEntry
      Do
        Try
          Data = New QuavitoTranspDataEntry(SR.ReadLine())
          If Data.IsDelete And ReadAll Then ReadAllData.Add(Data)
          If Not Data.IsDelete Then ReadAllData.Add(Data)
        Catch ex As Exception
        End Try
      Loop While Not SR.EndOfStream
      Return ReadAllData
    Catch ex As Exception
      IsOk = False
      _LastExcp = ex
      Return New Microsoft.VisualBasic.Collection
    End Try
  End Function

  Public Function SetToStart() As Boolean
    Try
      _LastExcp = Nothing
      SetToStart = True
      If Not FileIsOpen Then Return False
      Try
        _FS.Position = cFileDataStart
      Catch ex As Exception
        _LastExcp = ex
        Return False
      End Try
    Catch ex As Exception
      _LastExcp = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' A new StreamReader is created on each call and then discarded without being disposed, because
  ''' disposing it would also close _FS. The file is not checked for being open: a closed file makes
  ''' the call fail, which is caught and gives an empty string.
  ''' </summary>
  Public Function ReadNextLine() As String
    Try
      _LastExcp = Nothing
      ReadNextLine = String.Empty
      Dim CPos As Long = _FS.Position
      Dim SR As StreamReader = New StreamReader(_FS, _Enc)
      Dim CLine As String = SR.ReadLine
      ReadNextLine = String.Empty & CLine
      ' The reader has read past the line into its buffer, so the position is set explicitly. With
      ' one byte per character and CRLF endings, the line "ABC" at 384 moves the position to 384 +
      ' 3 + 2 = 389.
      If CLine IsNot Nothing Then _FS.Position = CPos + CLine.Length + 2
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

  Public Function ReadNextEntry() As QuavitoTranspDataEntry
    Try
      _LastExcp = Nothing
      ReadNextEntry = Nothing
      ' Returns Nothing at the end of the data or on any error, including a line the entry
      ' constructor rejects.
      If _FS.Position >= _FS.Length Then Return Nothing
      Return New QuavitoTranspDataEntry(ReadNextLine())
    Catch ex As Exception
      Return Nothing
    End Try
  End Function

  ''' <summary>
  ''' Hashes every byte from offset 384 to the end of the file, so the header itself is never part
  ''' of the hash. The caller's position is restored afterwards. With IsOk False the result is an
  ''' empty string.
  ''' </summary>
  Public Function RecalcHash(ByVal WriteToFile As Boolean, ByRef IsOk As Boolean) As String
    Try
      _LastExcp = Nothing
      RecalcHash = String.Empty
      IsOk = True
      If Not FileIsOpen Then
        IsOk = False
        RecalcHash = String.Empty
        Exit Function
      End If
      ' aktuelle Position des Dateizeigers ablegen...
      Dim CPos As Long = _FS.Position
      ' Ab Start...
      _FS.Position = cFileDataStart
      ' Hash ermitteln
      Dim ManSHA1 As SHA1Managed = New SHA1Managed()
      ' ComputeHash reads the stream to its end. A 20-byte SHA-1 becomes a 28-character Base64
      ' string.
      Dim ByteHash() As Byte = ManSHA1.ComputeHash(_FS)
      Dim StrHash As String = Convert.ToBase64String(ByteHash)
      RecalcHash = StrHash
      If WriteToFile Then
        _HdrLines(0) = StrHash
        Dim ByteHdr() As Byte = _Enc.GetBytes(StrHash.PadRight(254) & Chr(13) & Chr(10))
        ' an Byte 0 in der Datei
        _FS.Position = 0
        _FS.Write(ByteHdr, 0, ByteHdr.Length)
        ' Flush
        _FS.Flush()
      End If
      ' Dateiposition wieder zurücksetzen...
      _FS.Position = CPos
    Catch ex As Exception
      IsOk = False
      _LastExcp = ex
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Writes raw bytes that are not split into lines. Append puts them at the end. Otherwise the
  ''' file is emptied and rebuilt from the in-memory header, followed by the bytes. The counter is
  ''' then raised from the in-memory FileVersion, with -1 treated as 0, so the first write gives 1.
  ''' The hash is not recomputed here.
  ''' </summary>
  Public Function AddStreamedData(ByVal Buffer() As Byte, ByVal Append As Boolean) As Boolean
    Try
      _LastExcp = Nothing
      Dim IsOk As Boolean = True
      If Not FileIsOpen Then Return False
      If Append Then
        ' einfach ans Ende der Datei gehen...
        _FS.Position = _FS.Length
      Else
        ' Dateninhalt verwerfen, einen vorläufige Header anlegen
        _FS.SetLength(0)
        ' After SetLength(0) the position is 0, and WriteHeader restores it to 0, so the explicit
        ' seek to 384 below is needed.
        If Not WriteHeader() Then Return False
        ' und dann an den Datenanfang gehen...
        _FS.Position = cFileDataStart
      End If
      ' schließlich den Datenblock schreiben
      _FS.Write(Buffer, 0, Buffer.Length)
      ' Daten auf die Platte schreiben...
      _FS.Flush()
      ' Header (Version und "LastEdit") aktualisieren....
      Dim VersInt As Integer = Math.Max(FileVersion, 0)
      VersInt += 1
      _HdrLines(2) = VersInt.ToString
      _HdrLines(3) = Now.ToString(Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
      Return WriteHeader()
    Catch ex As Exception
      _LastExcp = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Does the same as the byte-array overload, but copies the source stream to the file in
  ''' 4096-byte blocks.
  ''' </summary>
  Public Function AddStreamedData(ByVal Stream As Stream, ByVal Append As Boolean) As Boolean
    Try
      _LastExcp = Nothing
      Dim IsOk As Boolean = True
      If Not FileIsOpen Then Return False
      If Append Then
        ' einfach ans Ende der Datei gehen...
        _FS.Position = _FS.Length
      Else
        ' Dateninhalt verwerfen, einen vorläufige Header anlegen
        _FS.SetLength(0)
        If Not WriteHeader() Then Return False
        ' und dann an den Datenanfang gehen...
        _FS.Position = cFileDataStart
      End If
      ' die Datenblöcke lesen und direkt in die Datei schreiben...
      Dim ReadBytes As Integer = 0
      Dim Buffer(4096 - 1) As Byte
      ' Rewinding fails on streams that cannot seek; such a stream is then copied from its current
      ' position.
      Try
        ' Für den Fall...
        Stream.Position = 0
      Catch ex As Exception
      End Try
      Do
        ' The loop stops after the first read that returns 0 bytes, and writing that empty block
        ' changes nothing.
        ReadBytes = Stream.Read(Buffer, 0, Buffer.Length)
        _FS.Write(Buffer, 0, ReadBytes)
      Loop While ReadBytes > 0
      ' Daten auf die Platte schreiben...
      _FS.Flush()
      ' Header (Version und "LastEdit") aktualisieren....
      Dim VersInt As Integer = Math.Max(FileVersion, 0)
      VersInt += 1
      _HdrLines(2) = VersInt.ToString
      _HdrLines(3) = Now.ToString(Globalization.CultureInfo.CreateSpecificCulture("de-DE"))
      Return WriteHeader()
    Catch ex As Exception
      _LastExcp = ex
      Return False
    End Try
  End Function

#End Region
#Region " Private Methods "

  ''' <summary>
  ''' Gives a new file an empty hash, the current format version, counter 0 and the current time;
  ''' WriteHeader supplies all the padding.
  ''' </summary>
  Private Sub InitHeader()
    _HdrLines(0) = String.Empty
    _HdrLines(0).PadRight(254)
    _HdrLines(1) = cFileFormatVers
    _HdrLines(2) = "0"
    _HdrLines(3) = Now.ToString(Globalization.CultureInfo.CreateSpecificCulture("de-DE")) ' vorerst TimeNow  
    _HdrLines(4) = String.Empty
    _HdrLines(4).PadRight(30, "-")
  End Sub

  ''' <summary>
  ''' Fills up to five slots from the start of the file and restores the stream position. A shorter
  ''' file leaves its last slot as "" and the remaining slots unchanged. Values keep their padding,
  ''' which is why the properties trim them.
  ''' </summary>
  Private Function ReadHeader() As Boolean
    Try
      ' Dateiposition sichern
      Dim CPos As Long = _FS.Position
      Dim SR As StreamReader = New StreamReader(_FS, _Enc)
      ' An den Dateianfang fahren...
      _FS.Position = 0
      Dim CLine As String
      Dim i As Integer
      Do
        CLine = SR.ReadLine()
        _HdrLines(i) = String.Empty & CLine
        i += 1
      Loop Until CLine Is Nothing Or i = 5
      SR = Nothing
      ' Dateiposition zurücksetzen
      _FS.Position = CPos
      Return True
    Catch ex As Exception
      _LastExcp = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Rewrites the whole header at offset 0 from _HdrLines, then restores the position the caller
  ''' had. The padding widths here determine cFileDataStart.
  ''' </summary>
  Private Function WriteHeader() As Boolean
    Try
      ' Dateiposition sichern
      Dim CPos As Long = _FS.Position
      ' Ab Start...
      _FS.Position = 0
      Dim SB As StringBuilder = New StringBuilder()
      ' Slots 1 to 3 are padded with spaces and slot 4 with dashes, so an empty separator slot
      ' becomes 30 dashes.
      For i As Integer = 0 To _HdrLines.GetUpperBound(0)
        Select Case i
          Case 0 : SB.AppendLine(_HdrLines(i).PadRight(254))
          Case 1, 2, 3 : SB.AppendLine(_HdrLines(i).PadRight(30))
          Case 4 : SB.AppendLine(_HdrLines(i).PadRight(30, "-"))
        End Select
      Next
      Dim SeqBytes() As Byte = _Enc.GetBytes(SB.ToString)
      _FS.Write(SeqBytes, 0, SeqBytes.Length)
      _FS.Flush()
      _FS.Position = CPos
      Return True
    Catch ex As Exception
      _LastExcp = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Hashes the line without its first character and returns the result as Base64. Any exception,
  ''' including the one an empty line raises in Substring, gives String.Empty.
  ''' </summary>
  Private Function pvGetLineHash(ByVal Line As String) As String
    Try
      Dim ManSHA1 As SHA1Managed = New SHA1Managed()
      Dim ByteHash() As Byte = ManSHA1.ComputeHash(_Enc.GetBytes(Line.Substring(1, (Line.Length - 1))))
      Return Convert.ToBase64String(ByteHash)
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

#End Region

End Class
