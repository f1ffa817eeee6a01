' Computes a Base64 checksum of a stream or file in one of two block-wise schemes, so large data
' never has to be held whole in memory. HashCommon20 SHA-1-hashes each 1 MiB block, joins the
' Base64 texts of those block hashes and SHA-1-hashes that text; HashDex3 SHA-256-hashes each 4
' MiB block and SHA-256-hashes the concatenated raw block hashes. Both run the same steps: rewind,
' read and hash block by block, report progress through a KsDx3HashProgress delegate that can stop
' the run, then restore or close the stream in Finally. The two MakeFileHash overloads open a file
' for reading and pick one scheme, optionally adding a scheme prefix. Caught failures are logged
' through _Logger under the instance ID and reported as a False return.
Imports System.Security.Cryptography
Imports ObleZa.Common20.Logging
Imports ObleZa.Common20.Logging.Server
Imports ObleZa.Common20

Namespace Data.Dex3

  ''' <summary>
  ''' Bietet Funktionen zum Erstellen von sogn. DEX-3 Prüfsummen.<br/>
  ''' Hierbei handelt es sich um eine ObleZa-Implementierung zur Erzeugung von Daten-Prüfsummen.
  ''' </summary>
  ''' <remarks>Diese Implementierung soll die Verarbeitung von besonders großen Datenmengen 
  ''' (z.B. Multimediadateien) vereinfachen und beschleunigen helfen.</remarks>
  Public Class KsDx3DataHash

    ''' <summary>
    ''' Only passed to KsStdHelper.GetSourceName to tag log entries; the constructors trim it, and
    ''' concatenating with String.Empty first turns Nothing into an empty string.
    ''' </summary>
    Private _InstanceID As String = String.Empty
    ''' <summary>
    ''' Each constructor sets either LogEngine or LogServer on this wrapper, never both; the
    ''' parameterless one sets neither.
    ''' </summary>
    Private _Logger As New KsCombinedLogWrapper()


    Public Sub New()
    End Sub
    Public Sub New(LogEng As KsSimpleAppLogger)
      _Logger.LogEngine = LogEng
    End Sub
    Public Sub New(LogEng As KsSvrLoggerBase)
      _Logger.LogServer = LogEng
    End Sub
    Public Sub New(LogEng As KsSimpleAppLogger, InstanceID As String)
      _Logger.LogEngine = LogEng
      _InstanceID = (String.Empty & InstanceID).Trim()
    End Sub
    Public Sub New(LogEng As KsSvrLoggerBase, InstanceID As String)
      _Logger.LogServer = LogEng
      _InstanceID = (String.Empty & InstanceID).Trim()
    End Sub


    ''' <summary>
    ''' Berechnet die Cmn20 Prüfsumme eines Datenstroms. (z.B. Dateiname)
    ''' </summary>
    ''' <param name="Stream">Der Datenstrom</param>
    ''' <param name="CloseStream">Kennzeichen zum Schließen/Entsorgen des Datenstroms</param>
    ''' <param name="Reposition">Kennzeichen zum Zurückpositionieren des Datenstroms</param>
    ''' <param name="ProgressDlgt">Der Delegat an den die Fortschrittsinfos weitergegebn werden<br/>
    ''' oder Nothing</param>
    ''' <param name="ProgressInterval">Der zeitliche Abstand der Fortschrittsrückmeldungen in Sekunden oder '0' zur Deaktivierung</param>
    ''' <param name="Result">Das Ergebnis: Die Base64-übersetzte Prüfsumme</param>
    ''' <returns>True == Ok, False == Fail</returns>
    Public Function HashCommon20(Stream As IO.Stream, CloseStream As Boolean,
                             Reposition As Boolean, ProgressDlgt As KsDx3HashProgress,
                             ProgressInterval As Integer, ByRef Result As String) As Boolean

      ' The block size fixes the result: the same data hashed with another block size gives a
      ' different checksum, so this constant must stay in step with any stored Cmn20 values.
      Const ReadBlockSize As Integer = 1024 * 1024
      ' -1 marks that the original position was never read; if Stream.Position throws on the next
      ' lines, Finally then skips repositioning.
      Dim OriStreamPos As Long = -1
      Dim IsOk, Aborted As Boolean
      Dim Buf As Byte()
      Dim RdCount As Integer
      Dim HProv As SHA1Managed
      Dim OldTime As DateTime
      Dim StreamSize As Long
      Dim ProgFail As Boolean

      Dim SB As Text.StringBuilder

      Try
        IsOk = True
        OriStreamPos = Stream.Position
        Result = String.Empty
        SB = New Text.StringBuilder()
        Buf = New Byte(ReadBlockSize - 1) {}


        '------------------------------
        ' Datei lesen und Base64-Daten generieren
        '------------------------------

        If Stream.CanSeek Then Stream.Position = 0
        ' On a stream that cannot seek, Length normally throws NotSupportedException, which the
        ' Catch turns into a False result.
        StreamSize = Stream.Length

        ' Only logged, not treated as failure: hashing then starts wherever the stream currently
        ' stands.
        If Stream.Position <> 0 Then
          _Logger.AddSysMsg("Der Positionszeiger konnte nicht an den Anfang des Datenstroms gesetzt werden." & vbCrLf &
                           "    Suchvorg. möglich ..: " & KsStdHelper.BoolToString(Stream.CanSeek, "Ja", "Nein"),
                           KsStdHelper.GetSourceName(_InstanceID))
        End If


        'Initialisieren für hashen der Segmente
        '------------------------------
        HProv = New SHA1Managed()
        Aborted = False
        ProgFail = False
        OldTime = DateTime.UtcNow



        ' The loop runs at least once and ends after the first read that returns fewer bytes than
        ' the buffer, or once the delegate fails or aborts. Example, 2.5 MiB read in full blocks:
        ' reads of 1, 1 and 0.5 MiB add three 28-character Base64 SHA-1 texts, and SHA-1 over
        ' those 84 ASCII characters gives the 28-character result. An exact multiple of 1 MiB
        ' costs one extra empty read that adds nothing.
        Do
          RdCount = Stream.Read(Buf, 0, ReadBlockSize)


          ' Datei Base64 konvertiert lesen
          '------------------------------
          If (RdCount > 0) Then SB.Append(Convert.ToBase64String(HProv.ComputeHash(Buf, 0, RdCount)))


          'Progress behandeln
          '------------------------------
          If (ProgressDlgt IsNot Nothing) And ((DateTime.UtcNow.Subtract(OldTime)).TotalSeconds >= ProgressInterval) Then

            ' Stream.Position is read after the block, so it gives bytes consumed so far; Aborted
            ' is passed by reference so the delegate can request a stop.
            ProgFail = Not ProgressDlgt(Stream.Position, StreamSize, "Erstelle Cmn20 Prüfsumme", Aborted)

            OldTime = DateTime.UtcNow
          End If


        Loop While ((RdCount >= ReadBlockSize) And (Not (ProgFail Or Aborted)))

        'Fertigmeldung zwischen.
        '------------------------------
        If (ProgressInterval > 0) And (ProgressDlgt IsNot Nothing) And (Not (ProgFail Or Aborted)) Then
          ' The closing report runs only for a positive interval. With an interval of 0 the
          ' elapsed-time test above always passes, so the delegate is already called after each
          ' block.
          ProgFail = Not ProgressDlgt(Stream.Position, StreamSize, "Erstelle DEX-3 Prüfsumme", Aborted)
        End If

        ' Failure is checked before abort, so when the delegate both returns False and sets Abort,
        ' only the system message is logged; Result stays empty in either case.
        If ProgFail Then
          _Logger.AddSysMsg("Der Vorgang wurde auf Grund einer negativen Fortschrittsrückmeldung abgebrochen!" & vbCrLf &
                            "Bitte ggf. vorhandene Fehlereinträge (vorangehend) beachten!", KsStdHelper.GetSourceName(_InstanceID))
          IsOk = False : Exit Try
        End If

        If Aborted Then
          _Logger.AddTrace("Der Vorgang wurde durch eine externe Anforderung abgebrochen!", KsStdHelper.GetSourceName(_InstanceID))
          IsOk = False : Exit Try
        End If

        'Hashen des Base64-Strings.
        '------------------------------
        Result = Convert.ToBase64String(HProv.ComputeHash((New System.Text.ASCIIEncoding().GetBytes(SB.ToString()))))


      Catch ExGlob As Exception

        _Logger.AddError(ExGlob, KsStdHelper.GetSourceName(_InstanceID))
        IsOk = False : Exit Try


      Finally

        ' Repositioning is skipped when the stream is closed anyway or Reposition is False; errors
        ' here are logged but do not change the return value.
        If (OriStreamPos > -1) AndAlso Reposition AndAlso Stream.CanSeek AndAlso (Not CloseStream) Then
          Try : Stream.Position = OriStreamPos
          Catch Ex1 As Exception
            _Logger.AddError(Ex1, KsStdHelper.GetSourceName(_InstanceID & " [Positionieren]"))
          End Try
        End If

        ' Runs on success and failure alike, so with CloseStream the caller must not use the
        ' stream afterwards; errors from Close and Dispose are dropped.
        If CloseStream Then
          Try : Stream.Close()
          Catch : End Try
          Try : Stream.Dispose()
          Catch : End Try
        End If

      End Try

      Return IsOk
    End Function
    ''' <summary>
    ''' Berechnet die DEX-3 Prüfsummen eines Datenstroms. (z.B. Dateiname)
    ''' </summary>
    ''' <param name="Stream">Der Datenstrom</param>
    ''' <param name="CloseStream">Kennzeichen zum Schließen/Entsorgen des Datenstroms</param>
    ''' <param name="Reposition">Kennzeichen zum Zurückpositionieren des Datenstroms</param>
    ''' <param name="ProgressDlgt">Der Delegat an den die Fortschrittsinfos weitergegebn werden<br/>
    ''' oder Nothing</param>
    ''' <param name="ProgressInterval">Der zeitliche Abstand der Fortschrittsrückmeldungen in Sekunden oder '0' zur Deaktivierung</param>
    ''' <param name="Result">Das Ergebnis: Die Base64-übersetzte Prüfsumme</param>
    ''' <returns>True == Ok, False == Fail</returns>
    Public Function HashDex3(Stream As IO.Stream, CloseStream As Boolean, Reposition As Boolean,
                             ProgressDlgt As KsDx3HashProgress, ProgressInterval As Integer, ByRef Result As String) As Boolean

      ' 4 MiB blocks; as in HashCommon20 the size is part of the checksum definition.
      Const ReadBlockSize As Integer = 1024 * 1024 * 4

      Dim OriStreamPos As Long = -1
      Dim IsOk, Aborted As Boolean
      Dim Buf As Byte()
      Dim RdCount As Integer
      Dim HProv As SHA256Managed
      Dim HValue As Byte()
      Dim TmpStream As IO.MemoryStream

      Dim OldTime As DateTime
      Dim StreamSize As Long
      Dim ProgFail As Boolean

      Try
        IsOk = True
        OriStreamPos = Stream.Position
        Result = String.Empty
        Buf = New Byte(ReadBlockSize - 1) {}


        '------------------------------
        ' Datei lesen und Base64-Daten generieren
        '------------------------------

        If Stream.CanSeek Then Stream.Position = 0
        StreamSize = Stream.Length


        If Stream.Position <> 0 Then
          _Logger.AddSysMsg("Der Positionszeiger konnte nicht an den Anfang des Datenstroms gesetzt werden." & vbCrLf &
                              "    Suchvorg. möglich ..: " & KsStdHelper.BoolToString(Stream.CanSeek, "Ja", "Nein"),
                              KsStdHelper.GetSourceName(_InstanceID))
        End If


        'Initialisieren für hashen der Segmente
        '------------------------------
        HProv = New SHA256Managed()
        Aborted = False
        ProgFail = False
        ' Holds only the 32-byte SHA-256 value of each block, so its size grows by 32 bytes per 4
        ' MiB of input.
        TmpStream = New IO.MemoryStream()
        OldTime = DateTime.UtcNow


        ' Example: a 10 MiB stream read in full blocks yields blocks of 4, 4 and 2 MiB, three
        ' block hashes (96 bytes), and one SHA-256 over those 96 bytes, Base64-encoded to 44
        ' characters.
        Do
          RdCount = Stream.Read(Buf, 0, ReadBlockSize)


          'Hashwert eines Teilblocks erstellen.
          '------------------------------
          If (RdCount > 0) Then
            ' HProv is reused for every block and for the final hash; each ComputeHash call on a
            ' HashAlgorithm starts from a fresh state, so the blocks do not affect each other.
            HValue = HProv.ComputeHash(Buf, 0, RdCount)
            TmpStream.Write(HValue, 0, HValue.Length)
          End If


          'Progress behandeln
          '------------------------------
          If (ProgressDlgt IsNot Nothing) And ((DateTime.UtcNow.Subtract(OldTime)).TotalSeconds >= ProgressInterval) Then

            ' Same progress contract as in HashCommon20: a False return stops the loop as a
            ' failure, Abort set to True stops it as an external abort.
            ProgFail = Not ProgressDlgt(Stream.Position, StreamSize, "Erstelle DEX-3 Prüfsumme", Aborted)

            OldTime = DateTime.UtcNow
          End If


        Loop While ((RdCount >= ReadBlockSize) And (Not (ProgFail Or Aborted)))


        'Fertigmeldung zwischen.
        '------------------------------
        If (ProgressInterval > 0) And (ProgressDlgt IsNot Nothing) And (Not (ProgFail Or Aborted)) Then
          ' After the loop Stream.Position normally equals the data read in total, so the delegate
          ' sees the final position.
          ProgFail = Not ProgressDlgt(Stream.Position, StreamSize, "Erstelle DEX-3 Prüfsumme", Aborted)
        End If

        If ProgFail Then
          _Logger.AddSysMsg("Der Vorgang wurde auf Grund einer negativen Fortschrittsrückmeldung abgebrochen!" & vbCrLf &
                            "Bitte ggf. vorhandene Fehlereinträge (vorangehend) beachten!", KsStdHelper.GetSourceName(_InstanceID))
          IsOk = False : Exit Try
        End If

        If Aborted Then
          _Logger.AddTrace("Der Vorgang wurde durch eine externe Anforderung abgebrochen!", KsStdHelper.GetSourceName(_InstanceID))
          IsOk = False : Exit Try
        End If


        'Hash über die Teilhashs berechnen
        '------------------------------
        TmpStream.Position = 0
        ' The second level of hashing: the block hashes are read back from the start of TmpStream,
        ' which is why its position is reset first.
        Result = Convert.ToBase64String(HProv.ComputeHash(CType(TmpStream, IO.Stream)))
        ' Reached only on success; on the abort, failure and exception paths the memory stream is
        ' left for the garbage collector.
        TmpStream.Close()
        TmpStream.Dispose()


      Catch ExGlob As Exception

        _Logger.AddError(ExGlob, KsStdHelper.GetSourceName(_InstanceID))
        IsOk = False : Exit Try


      Finally

        If (OriStreamPos > -1) AndAlso Reposition AndAlso Stream.CanSeek AndAlso (Not CloseStream) Then
          Try : Stream.Position = OriStreamPos
          Catch Ex1 As Exception
            _Logger.AddError(Ex1, KsStdHelper.GetSourceName(_InstanceID & " [Positionieren]"))
          End Try
        End If

        If CloseStream Then
          Try : Stream.Close()
          Catch : End Try
          Try : Stream.Dispose()
          Catch : End Try
        End If

      End Try

      Return IsOk
    End Function
    ''' <summary>
    ''' Erstellt die DEX-3 Prüfsumme einer Datei.
    ''' </summary>
    Public Function MakeFileHash(File As IO.FileInfo, Dex3Hash As Boolean,
                                 WithPrefix As Boolean, ProgressDlgt As KsDx3HashProgress,
                                 ProgressInterval As Integer, ByRef Result As String) As Boolean

      Dim FStm As IO.FileStream = Nothing
      Dim Ok As Boolean

      Try
        Ok = True

        If File Is Nothing Then
          _Logger.AddSysMsg("Kein gültiges Dateiinfo-Objekt übergeben!", KsStdHelper.GetSourceName(_InstanceID))
          Ok = False : Exit Try
        End If

        ' Refresh makes Exists reflect the file system now rather than the state cached when the
        ' FileInfo was built.
        File.Refresh()
        If Not File.Exists Then
          _Logger.AddSysMsg("Die angegebene Datei existiert nicht!" & vbCrLf &
                            "    Datei ..............: " & File.FullName,
                            KsStdHelper.GetSourceName(_InstanceID))
          Ok = False : Exit Try
        End If

        ' FileShare.Read lets other readers open the file during hashing but keeps writers out, so
        ' the content cannot change mid-run.
        FStm = File.Open(IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)

        If Dex3Hash Then
          ' CloseStream True and Reposition False hand the stream over to the hash method, which
          ' closes it; the Finally below closes it again only as a fallback, and its errors are
          ' dropped.
          Ok = Me.HashDex3(FStm, True, False, ProgressDlgt, ProgressInterval, Result)
          ' The prefix is added only after a successful hash, so a failed run leaves Result
          ' without it.
          If Ok And WithPrefix Then Result = "DEX-3:" & Result
        Else
          Ok = Me.HashCommon20(FStm, True, False, ProgressDlgt, ProgressInterval, Result)
          If Ok And WithPrefix Then Result = "CMN20:" & Result
        End If


      Catch ExGlob As Exception

        _Logger.AddError(ExGlob, KsStdHelper.GetSourceName(_InstanceID))
        Ok = False : Exit Try


      Finally
        ' FStm stays Nothing when validation fails or File.Open throws, so there is nothing to
        ' close then.
        If Not (FStm Is Nothing) Then
          Try : FStm.Close()
          Catch : End Try
          Try : FStm.Dispose()
          Catch : End Try
        End If

      End Try
      Return Ok
    End Function
    ''' <summary>
    ''' Erstellt die DEX-3 Prüfsumme einer Datei.
    ''' </summary>
    Public Function MakeFileHash(File As String, Dex3Hash As Boolean, WithPrefix As Boolean, ProgressDlgt As KsDx3HashProgress,
                                 ProgressInterval As Integer, ByRef Result As String) As Boolean
      Dim Ok As Boolean
      Dim FInf As IO.FileInfo

      Try
        Ok = True

        ' Concatenating with String.Empty turns Nothing into an empty string so Trim cannot fail
        ' and the next test catches it.
        File = (String.Empty & File).Trim
        If String.IsNullOrEmpty(File) Then
          _Logger.AddSysMsg("Kein gültiger Dateipfad übergeben!", KsStdHelper.GetSourceName(_InstanceID))
          Ok = False : Exit Try
        End If

        'Pfad in Dateiinfo-Objekt verpacken und weiter auf eine Basistest-Methode übergeben.
        FInf = New IO.FileInfo(File)
        ' The FileInfo constructor can throw on a malformed path; that lands in the Catch below
        ' and yields False.
        Ok = Me.MakeFileHash(FInf, Dex3Hash, WithPrefix, ProgressDlgt, ProgressInterval, Result)


      Catch ExGlob As Exception

        _Logger.AddError(ExGlob, KsStdHelper.GetSourceName(_InstanceID))
        Ok = False : Exit Try

      End Try

      Return Ok
    End Function


    ''' <summary>
    ''' Progress callback for both hash methods: CurrentPos and DataSize are in bytes; returning
    ''' False ends the run as a failure, setting Abort to True ends it as an external abort.
    ''' </summary>
    Public Delegate Function KsDx3HashProgress(CurrentPos As Long, DataSize As Long, Message As String, ByRef Abort As Boolean) As Boolean

  End Class

End Namespace
