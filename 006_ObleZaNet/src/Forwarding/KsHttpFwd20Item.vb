Imports ObleZa.Util.KsSysTools

Namespace Forwarding
''' <summary>
''' Baseclass for storing information about a HTTP-request to be forwarded
''' </summary>
''' <remarks></remarks>
Public Class KsHttpFwd20Item
  Public Const FileExtension As String = ".KFwd"
  Private Const cTknLinkS As String = "<LINK>"
  Private Const cTknLinkE As String = "</LINK>"
  Private Const cTknDataS As String = "<ADDDATA>"
  Private Const cTknDataE As String = "</ADDDATA>"
  Private Const cTknPayLoad As String = "------ PAYLOAD ------"
  Private Const cNmeCntTyp As String = "Cnt-Type:"
  Private Const cNmeCntEnc As String = "Cnt-Enc:"
  Private Const cNmeCntLen As String = "Cnt-Len:"
  Private Const cNmeCntTag As String = "Cnt-ETAG:"
  'Dateiverwaltung
  Protected _FileName As String = "KeineDatei.KFwd"
  'Letzter Fehler
  Protected _LastExcept As System.Exception = Nothing
  ''' <summary>
  ''' Holds the method name and file name of the last error; it is empty when the last call worked.
  ''' </summary>
  Protected _LastSource As String = String.Empty
  'Linkitems
  Private _LinkCol As New Collection
  'Aktuelle Datei
  Private _MyFile As System.IO.FileInfo = Nothing
  'Weitergabedaten
  Private _CntTyp As String = String.Empty
  Private _CntEnc As String = String.Empty
  Private _CntLen As Long = -1
  Private _CntETg As String = String.Empty
  Private _Enc As New System.Text.UTF8Encoding
  Private _xDta() As Byte = New Byte() {}
  ''' <summary>
  ''' The payload of the request (UTF8-String)
  ''' </summary>
  ''' <value>The payload for this request, handled as UTF8 if set</value>
  ''' <returns>The payload stored in this item or a empty string if not set,
  ''' no data is stored or the UTF8-Decoding was not possible</returns>
  ''' <remarks></remarks>
  Public Property Payload() As String
    Get
      Try
        ' After any set this is never Nothing, because both setters replace Nothing with an empty
        ' array.
        If Not Me._xDta Is Nothing Then
          Return Me._Enc.GetString(Me._xDta)
        Else
          Return String.Empty
        End If
      Catch ex As System.Exception
        Return String.Empty
      End Try
    End Get
    Set(ByVal value As String)
      If value Is Nothing Then
        Me._xDta = New Byte() {}
      Else
        Me._xDta = Me._Enc.GetBytes(value)
      End If
    End Set
  End Property
  ''' <summary>
  ''' The byte-data for the payload
  ''' </summary>
  ''' <value>The raw bytedata to be used as payload of the request item
  ''' </value>
  ''' <returns>The raw bytedata stored in this item, NULLREFERENCE or a empty
  ''' byte-array if nothing is stored</returns>
  ''' <remarks></remarks>
  Public Property BinData() As Byte()
    Get
      Return Me._xDta
    End Get
    Set(ByVal value As Byte())
      If value Is Nothing Then
        Me._xDta = New Byte() {}
      Else
        ' The array is kept as given, so later changes to it by the caller change the payload as
        ' well.
        Me._xDta = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' The contentencoding for this request, if there is one
  ''' </summary>
  ''' <value>The contentencoding header to be used for this request. While
  ''' forwarding, a empty header will be used if this property was never
  ''' explicitly set</value>
  ''' <returns>The contentencoding header for this request.
  ''' Could be a empty string.</returns>
  ''' <remarks></remarks>
  Public Property ContentEncoding() As String
    Get
      Return Me._CntEnc
    End Get
    Set(ByVal value As String)
      ' Joining with String.Empty turns Nothing into an empty string before Trim, so this property
      ' never holds Nothing.
      Me._CntEnc = (String.Empty & value).Trim()
    End Set
  End Property
  ''' <summary>
  ''' The contenttype for this request, if there is one
  ''' </summary>
  ''' <value>The contenttype header to be used for this request. If it is set
  ''' to a non UTF8-Text, maybe some restrictions regarding the host may be handled!
  ''' </value>
  ''' <returns>The contenttype header for this request.
  ''' Could be a empty string.</returns>
  ''' <remarks></remarks>
  Public Property ContentType() As String
    Get
      Return Me._CntTyp
    End Get
    Set(ByVal value As String)
      Me._CntTyp = (String.Empty & value).Trim()
    End Set
  End Property
  ''' <summary>
  ''' The contentlength for this request, if there is one
  ''' </summary>
  ''' <value>The contentlength of the payload or a value less than 0 if not set</value>
  ''' <returns>The contentlength header for this request.</returns>
  ''' <remarks></remarks>
  Public Property ContentLength() As Long
    Get
      Return Me._CntLen
    End Get
    Set(ByVal value As Long)
      ' Every negative value is stored as -1, which means "not set".
      If value < 0 Then
        Me._CntLen = -1
      Else
        Me._CntLen = value
      End If
    End Set
  End Property
  ''' <summary>
  ''' The content-etag for the payload, if there is one
  ''' </summary>
  ''' <value>The ETAG for the given content</value>
  ''' <returns>The contentetag header for this request.</returns>
  ''' <remarks></remarks>
  Public Property ContentETAG() As String
    Get
      Return Me._CntETg
    End Get
    Set(ByVal value As String)
      Me._CntETg = (String.Empty & value).Trim()
    End Set
  End Property
  ''' <summary>
  ''' (renew) creates the associated KFwd-file from the given item
  ''' </summary>
  ''' <param name="TargetDir">The Pathinfos of the targetdir</param>
  ''' <returns>Returns a boolean-value and sets the result. 
  ''' The result is allways 'True' if there was no initialisation error!</returns>
  ''' <remarks>The filename contains the current [utc]-Datetime-stamp and a number
  ''' in the range of 0 to 99.</remarks>
  Public Function WriteToFile(ByVal TargetDir As System.IO.DirectoryInfo) As Boolean
    Dim mySource As String = "KsHttpForward.WriteToFile@" & Me._FileName
    Dim FileIsDamaged As Boolean = False
    Dim Result As Boolean = True
    Dim FS As System.IO.StreamWriter = Nothing
    Dim FI As System.IO.FileInfo = Nothing

    Try
      Me.ClearExecpt()
      TargetDir.Refresh()
      If Not TargetDir.Exists Then
        TargetDir.Create()
      End If
      'Sind Links vorhanden?
      If Me._LinkCol.Count < 1 Then
        ' Without a link the item is not written, so no file exists without at least one link.
        Throw New ApplicationException("No linkitems for this object!")
      End If
      'Dateinamen ermitteln
      Dim CurDTIM As Date = System.DateTime.UtcNow
      Dim CounterVal As Integer = 0
      Dim xDirSep As String = System.IO.Path.DirectorySeparatorChar
      Dim myFileName As String = String.Empty
      Do
          ' Each name is the UTC time to the second plus a two-digit counter, so a try with
          ' counter 7 ends in "_07.KFwd"; CreateNew fails if another writer took the name in the
          ' meantime, and the next counter is tried.
          myFileName = TargetDir.FullName & xDirSep & CurDTIM.ToString("yyyyMMdd_HHmmss\_") & CounterVal.ToString("00") & FileExtension
          FI = New System.IO.FileInfo(myFileName)
          ' A name that already exists is skipped without trying to open it.
          If Not FI.Exists Then
          Try
            FS = New System.IO.StreamWriter(FI.Open(System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.None))
          Catch ex As System.Exception
            FI = Nothing
            CounterVal += 1
          End Try
          Else
            FI = Nothing
            CounterVal += 1
          End If
          ' The loop stops as soon as a file was opened or after counter values 0 to 99 are used
          ' up, so at most 100 names are tried per call.
          If (FI IsNot Nothing) Or (CounterVal > 99) Then Exit Do
      Loop
      ' This check comes first, so running out of names is reported as such and not as a missing
      ' file object.
      If CounterVal > 99 Then
        Throw New ApplicationException("Can not create file (100 tries)!")
      End If
      If FI Is Nothing Then
        Throw New ApplicationException("No valid fileinfo-object!")
      End If
      If FS Is Nothing Then
        Throw New ApplicationException("No fileaccess available!")
      End If
      'Links eintragen
      Dim HeadRow As String = String.Empty
      FS.WriteLine(cTknLinkS)
      ' The link list is locked while it is written, so links cannot be added or removed during
      ' the loop.
      SyncLock Me._LinkCol
        For Each xl As KsHttpFwd20Link In Me._LinkCol
          If xl.ToDataString(HeadRow) Then
            FS.WriteLine(HeadRow)
          Else
            Throw New ApplicationException("Can not serialize linkitem")
          End If
        Next
      End SyncLock
      FS.WriteLine(cTknLinkE)
      'Underlay-Daten eintragen
      FS.WriteLine(cTknDataS)
      FS.WriteLine(cNmeCntEnc & Me._CntEnc)
      FS.WriteLine(cNmeCntTyp & Me._CntTyp)
      FS.WriteLine(cNmeCntTag & Me._CntETg)
      ' An unset length is written as -1.
      FS.WriteLine(cNmeCntLen & Me._CntLen.ToString())
      ' HeadRow is reused here for the extra data line, which is written only when it is not
      ' empty.
      If Me.GetAddData(HeadRow) Then
        If Not String.IsNullOrEmpty(HeadRow) Then
          FS.WriteLine(HeadRow)
        End If
      Else
        Throw New ApplicationException("Can not serialize additional data")
      End If
      FS.WriteLine(cTknDataE)
      'Nutzlast eintragen
      FS.WriteLine(cTknPayLoad)
      ' The payload is Base64 and has to stay the last section with no line break after it,
      ' because reading takes everything after the payload token as payload.
      FS.Write(System.Convert.ToBase64String(Me._xDta))
    Catch ex As System.Exception
      'Fehlerbehandlung
      Me._LastExcept = ex
      Me._LastSource = mySource
      FileIsDamaged = True
      Result = False
    Finally
      If FS IsNot Nothing Then
        Try
          FS.Flush()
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
      ' FI is only non-Nothing when this call created the file, so a failed write removes its own
      ' partial file and never an older one; the stream is closed above first because it holds the
      ' file with FileShare.None.
      If (FI IsNot Nothing) And (FileIsDamaged) Then
        FI.Delete()
      End If
    End Try
    If Result Then Me.SetFileData(FI)
    Return Result
  End Function
  ''' <summary>
  ''' Updates the file-content
  ''' </summary>
  ''' <returns>Returns TRUE on success and sets the result-value</returns>
  ''' <remarks>The call aborts with an error if no current file is set.</remarks>
  Public Function ActualizeFile() As Boolean
    Dim mySource As String = "KsHttpForward.ActualizeFile@" & Me._FileName
    Dim FileIsDamaged As Boolean = False
    Dim Result As Boolean = True
    Dim FS As System.IO.StreamWriter = Nothing
    Dim FI As System.IO.FileInfo = Nothing

    Try
      Me.ClearExecpt()
      'Ist die Datei bekannt?
      If Me._MyFile Is Nothing Then
        Throw New ApplicationException("No current file to this object!")
      End If
      Me._MyFile.Refresh()
      If Not Me._MyFile.Exists Then
        Throw New ApplicationException("The datafile of the object does not exist!")
      End If
      'Sind Links vorhanden?
      If Me._LinkCol.Count < 1 Then
        Throw New ApplicationException("No linkitems for this object!")
      End If
      'Neue Datei erzeugen
      FS = New System.IO.StreamWriter(New System.IO.MemoryStream())
      If FS Is Nothing Then
        Throw New ApplicationException("No fileaccess available!")
      End If
      'Links eintragen
      Dim HeadRow As String = String.Empty
      FS.WriteLine(cTknLinkS)
      SyncLock Me._LinkCol
        For Each xl As KsHttpFwd20Link In Me._LinkCol
          If xl.ToDataString(HeadRow) Then
            FS.WriteLine(HeadRow)
          Else
            Throw New ApplicationException("Can not serialize linkitem")
          End If
        Next
      End SyncLock
      FS.WriteLine(cTknLinkE)
      'Underlay-Daten eintragen
      FS.WriteLine(cTknDataS)
      FS.WriteLine(cNmeCntEnc & Me._CntEnc)
      FS.WriteLine(cNmeCntTyp & Me._CntTyp)
      FS.WriteLine(cNmeCntTag & Me._CntETg)
      FS.WriteLine(cNmeCntLen & Me._CntLen.ToString())
      If Me.GetAddData(HeadRow) Then
        If Not String.IsNullOrEmpty(HeadRow) Then
          FS.WriteLine(HeadRow)
        End If
      Else
        Throw New ApplicationException("Can not serialize additional data")
      End If
      FS.WriteLine(cTknDataE)
      'Nutzlast eintragen
      FS.WriteLine(cTknPayLoad)
      FS.Write(System.Convert.ToBase64String(Me._xDta))
      FS.Flush()
      Using FO As System.IO.FileStream = Me._MyFile.Open(System.IO.FileMode.Truncate, System.IO.FileAccess.Write, System.IO.FileShare.None)
        DirectCast(FS.BaseStream, System.IO.MemoryStream).WriteTo(FO)
      End Using
    Catch ex As System.Exception
      'Fehlerbehandlung
      Me._LastExcept = ex
      Me._LastSource = mySource
      FileIsDamaged = True
      Result = False
    Finally
      If FS IsNot Nothing Then
        Try
          FS.Flush()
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
    End Try
    Return Result
  End Function
  ''' <summary>
  ''' reads from a given file the content and settings of this file into the item
  ''' </summary>
  ''' <param name="FI">The fileinfo-obj of the file to be read</param>
  ''' <param name="Retries">The count of tries for a fileaccess</param>
  ''' <returns>Returns a boolean-value and sets the result. 
  ''' The result is allways 'True' if there was no initialisation error!</returns>
  ''' <remarks></remarks>
  Public Function ReadFromFile(ByVal FI As System.IO.FileInfo, ByVal Retries As Integer) As Boolean
    Dim mySource As String = "KsHttpForward.WriteToFile@" & Me._FileName
    Dim Result As Boolean = False
    Dim FS As System.IO.StreamReader = Nothing

    Try
      Me.ClearExecpt()
      Result = True
      'FileInfo sichern
      Me.SetFileData(FI)
      mySource = "KsHttpForward.WriteToFile@" & Me._FileName
      'Datei vorhanden ?
      If FI Is Nothing Then
        Throw New ArgumentException("No fileinformation given", "FI")
      End If
      FI.Refresh()
      If Not FI.Exists Then
        Throw New ArgumentException("File does not exist (""" & FI.FullName & """)", "FI")
      End If
      'Objekt säubern
      Me._LinkCol.Clear()
      Me._CntEnc = String.Empty
      Me._CntLen = -1
      Me._CntTyp = String.Empty
      Me._CntETg = String.Empty
      Me._xDta = New Byte() {}
      'Zugriff sichern
      If Retries < 1 Then
        Retries = 1
      End If
      ' Example: Retries = 3 gives up to three opens with a wait of just over 100 ms after each of
      ' the first two failures; the third failure ends the read and keeps the open error as inner
      ' exception.
      Dim CurCount As Integer = Retries
      Do While (CurCount > 0) And (FS Is Nothing)
        CurCount -= 1
        Try
          FI.Refresh()
          If Not FI.Exists Then
            Throw New ApplicationException("File is no longer available (""" & FI.FullName & """)")
          End If
          ' The file is opened with FileShare.None, so a writer that still has it open makes this
          ' fail; the retries are there to wait for it.
          FS = New System.IO.StreamReader(FI.Open(System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.None))
        Catch ex As Exception
          If CurCount < 1 Then
            Throw New ApplicationException("No fileaccess possible (" & Retries.ToString() & " tries)!", ex)
          End If
          Dim StrTim As Date = System.DateTime.UtcNow
          Do
            System.Threading.Thread.Sleep(20)
            Dim EndTim As Date = System.DateTime.UtcNow
            Dim SpanTim As TimeSpan = EndTim.Subtract(StrTim)
            If SpanTim.TotalMilliseconds > 100 Then
              Exit Do
            End If
          Loop
        End Try
      Loop
      'Inhalt lesen
      Dim CurLine As String = Nothing
      Dim EndDta As Boolean = False
      Dim StartDta As Boolean = False
      Dim EndLink As Boolean = False
      Dim StartLink As Boolean = False
      Dim PayLoad As Boolean = False
      Do
        CurLine = FS.ReadLine()
        ' Empty lines are skipped, but an empty line also comes back when the file ends, so only
        ' Nothing ends the loop.
        If Not String.IsNullOrEmpty(CurLine) Then
          Select Case True
            'Zustandsänderungen
            Case CurLine.StartsWith(cTknDataE) : EndDta = True
            Case CurLine.StartsWith(cTknDataS) : StartDta = True
            Case CurLine.StartsWith(cTknLinkE) : EndLink = True
            Case CurLine.StartsWith(cTknLinkS) : StartLink = True
            Case CurLine.StartsWith(cTknPayLoad)
              PayLoad = True
              ' ReadToEnd takes the rest of the file, and setting CurLine to Nothing ends the
              ' loop; anything that is not valid Base64 makes the whole read fail.
              Me.BinData = System.Convert.FromBase64String(FS.ReadToEnd())
              CurLine = Nothing
            Case Else
              'Nutzdaten
              If ((StartDta) And (Not EndDta)) And ((Not StartLink) And (Not EndLink) Or (StartLink And EndLink)) Then
                Select Case True
                  Case CurLine.StartsWith(cNmeCntEnc) : Me.ContentEncoding = CurLine.Substring(cNmeCntEnc.Length)
                  ' A value that is not a number makes the whole read fail; a negative value is
                  ' stored as -1 by the setter.
                  Case CurLine.StartsWith(cNmeCntLen) : Me.ContentLength = Long.Parse(CurLine.Substring(cNmeCntLen.Length))
                  Case CurLine.StartsWith(cNmeCntTyp) : Me.ContentType = CurLine.Substring(cNmeCntTyp.Length)
                  Case CurLine.StartsWith(cNmeCntTag) : Me.ContentETAG = CurLine.Substring(cNmeCntTag.Length)
                  Case Else
                    If Not Me.ReadAddDataLine(CurLine) Then
                      Throw New ApplicationException("Can not parse additional data!", Me._LastExcept)
                    End If
                End Select
              End If
              ' Link lines count only inside the LINK block and while the data block is either not
              ' started or already closed, so the two blocks must not overlap.
              If ((StartLink) And (Not EndLink)) And ((Not StartDta) And (Not EndDta) Or (StartDta And EndDta)) Then
                Dim xLnk As New KsHttpFwd20Link
                If xLnk.FromDataString(CurLine) Then
                  ' AddLink sets LastException on failure, so it is passed on here as inner
                  ' exception; a duplicate link is dropped without an error.
                  If Not Me.AddLink(xLnk) Then
                    Throw New ApplicationException("Can not add linkitem!", Me._LastExcept)
                  End If
                Else
                  Throw New ApplicationException("Can not parse linkitem!", xLnk.LastException)
                End If
              End If
          End Select
        End If
      Loop Until CurLine Is Nothing
      'Fehler prüfen 
      Dim MyErr As String = String.Empty
      ' Only the first missing token in this order is reported, even if several are missing.
      If Not EndDta Then
        MyErr &= "    -> Dataend-token missing" & vbCrLf
      ElseIf Not StartDta Then
        MyErr &= "    -> Datastart-token missing" & vbCrLf
      ElseIf Not PayLoad Then
        MyErr &= "    -> Payload-token missing" & vbCrLf
      ElseIf Not EndLink Then
        MyErr &= "    -> Linkend-token missing" & vbCrLf
      ElseIf Not StartLink Then
        MyErr &= "    -> Linkstart-token missing" & vbCrLf
      End If
      If Not String.IsNullOrEmpty(MyErr) Then
        MyErr = "Parsingerrors:" & vbCrLf & MyErr.TrimEnd(vbCrLf.ToCharArray)
        Throw New ApplicationException(MyErr)
      End If
    Catch ex As System.Exception
      'Fehlerbehandlung
      Me._LastExcept = ex
      Me._LastSource = mySource
      Result = False
    Finally
      If FS IsNot Nothing Then
        Try
          FS.Close()
        Catch ex As Exception
        End Try
        Try
          FS.Dispose()
        Catch ex As Exception
        End Try
      End If
    End Try
    Return Result
  End Function
  ''' <summary>
  ''' The last given exception
  ''' </summary>
  ''' <returns>Returns the last given exception</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property LastException() As Exception
    Get
      Return Me._LastExcept
    End Get
  End Property
  Public ReadOnly Property LastExcptSource() As String
    Get
      Return Me._LastSource
    End Get
  End Property
  ''' <summary>
  ''' Returns 'true' if a exception occured in the last operation
  ''' </summary>
  ''' <returns>Returns a boolean-flag</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property HasLastException() As Boolean
    Get
      Return Me._LastExcept IsNot Nothing
    End Get
  End Property
  ''' <summary>
  ''' Removes all links ans deletes the datafile of this object
  ''' </summary>
  ''' <remarks></remarks>
  Public Sub ClearLinks()
    Dim mySource As String = "KsHttpForward.ClearLinks@" & Me._FileName

    Try
      Me.ClearExecpt()
      Me._LinkCol.Clear()
      If Me._MyFile IsNot Nothing Then
        Me._MyFile.Refresh()
        ' The file reference is only dropped when the delete worked; if the file no longer exists,
        ' the reference is kept.
        If Me._MyFile.Exists Then
          Try
            Me._MyFile.Delete()
            Me._MyFile = Nothing
            Me._FileName = "KeineDatei.KFwd"
          Catch ex As Exception
            Me._LastExcept = ex
            Me._LastSource = mySource
          End Try
        End If
      End If
    Catch ex As Exception
      Me._LastExcept = ex
      Me._LastSource = mySource
    End Try
  End Sub
  ''' <summary>
  ''' Adds a linkitem to the object
  ''' </summary>
  ''' <param name="LinkItem">The linkitem to be added</param>
  ''' <returns>Returns true or false as result of the operation</returns>
  ''' <remarks>Linkitems are sorted by the given link case insesitive. So no duplicates are allowed.
  ''' Duplicates will be ignored and marked as "added" and no error will be reported.</remarks>
  Public Function AddLink(ByVal LinkItem As KsHttpFwd20Link) As Boolean
    Dim mySource As String = "KsHttpForward.AddLink@" & Me._FileName
    Dim Result As Boolean = True
    Try
      Me.ClearExecpt()
      Result = True
      ' The key is the link in upper case, so two links that differ only in case count as the same
      ' link and the second one is not added.
      If Me._LinkCol.Contains(LinkItem.Link.ToUpper()) Then
        Result = True
      Else
        ' A link that is Nothing already fails at ToUpper above and is reported through
        ' LastException, the same as an empty one.
        If String.IsNullOrEmpty(LinkItem.Link) Then
          Throw New ArgumentException("Empty links are not allowed")
        End If
        ' Only these three prefixes are accepted, checked without regard to case.
        If Not (LinkItem.Link.ToUpper().StartsWith("HTTP://") _
            Or LinkItem.Link.ToUpper().StartsWith("HTTPS://") _
            Or LinkItem.Link.ToUpper().StartsWith("$$SVRBASE$$")) Then
          Throw New ArgumentException("Wrong protocoll. Only ""HTTP://"" oo ""HTTPS://"" allowed!")
        End If
        Me._LinkCol.Add(LinkItem, LinkItem.Link.ToUpper())
      End If
    Catch ex As Exception
      Me._LastExcept = ex
      Me._LastSource = mySource
      Result = False
    End Try
    Return Result
  End Function
  ''' <summary>
  ''' Removes a linkitem from the object
  ''' </summary>
  ''' <param name="Link">The linkitem to be removed as case-insesitive-string (a simple
  ''' serverlink without parameters)</param>
  ''' <returns>Returns a boolean-value for the successstate of the operation, if there
  ''' was no lock-esception of fileaccess.
  ''' The return value ist TRUE if the LinkItem does not exists!
  ''' </returns>
  ''' <remarks>In the case there removes all links, the datafile w'll be deleted
  ''' and the object-properties will be reset</remarks>
  Public Function RemoveLink(ByVal Link As String) As Boolean
    Dim mySource As String = "KsHttpForward.RemoveLink@" & Me._FileName
    Dim Result As Boolean = True
    Try
      Me.ClearExecpt()
      Result = True
      If String.IsNullOrEmpty(Link) Then
        Result = True
      Else
        Link = Link.Trim()
        ' The link is trimmed before lookup, but AddLink stores the key without trimming, so a key
        ' with spaces around it is not found here.
        If Me._LinkCol.Contains(Link.ToUpper()) Then
          Me._LinkCol.Remove(Link.ToUpper())
          ' Removing the last link also deletes the file; if the delete fails, the link is still
          ' gone and False is returned.
          If (Me._LinkCol.Count = 0) And (Me._MyFile IsNot Nothing) Then
            Me._MyFile.Refresh()
            If Me._MyFile.Exists Then
              Try
                Me._MyFile.Delete()
                Me._MyFile = Nothing
                Me._FileName = "KeineDatei.KFwd"
              Catch ex As Exception
                Me._LastExcept = ex
                Me._LastSource = mySource
                Result = False
                Exit Try
              End Try
            End If
          End If
        End If
      End If
    Catch ex As Exception
      Me._LastExcept = ex
      Me._LastSource = mySource
      Result = False
    End Try
    Return Result
  End Function
  ''' <summary>
  ''' Returns a specified KsLinkItem from the object with a given count-id
  ''' </summary>
  ''' <param name="ID">The id of the desired object</param>
  ''' <value></value>
  ''' <returns>'null' (evtl. 'nothing') if the link not contained</returns>
  ''' <remarks>The linkitems are enumerated from 1 to n
  ''' </remarks>
  Default Public ReadOnly Property Link(ByVal ID As Integer) As KsHttpFwd20Link
    Get
      ' Links are counted from 1; any index outside 1 to LinkCount gives Nothing instead of an
      ' error.
      If ID < 1 Or ID > Me._LinkCol.Count Then
        Return Nothing
      Else
        Return DirectCast(Me._LinkCol.Item(ID), KsHttpFwd20Link)
      End If
    End Get
  End Property
  ''' <summary>
  ''' Returns the count of the linkitems
  ''' </summary>
  ''' <value></value>
  ''' <returns>The count of the linkitems stored in this object</returns>
  ''' <remarks></remarks>
  Public ReadOnly Property LinkCount() As Integer
    Get
      Return Me._LinkCol.Count
    End Get
  End Property
  ''' <summary>
  ''' resets the count and last-fields of this item
  ''' -- CALL ONLY AT THE BEGINING OF A PUBLIC CALLED METHOD OR PROPERTY ! --
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub ClearExecpt()
    ' Every public call begins with this, so LastException always refers to the last call only;
    ' calling it later would erase an error already caught.
    Me._LastExcept = Nothing
    Me._LastSource = String.Empty
  End Sub
  ''' <summary>
  ''' sets the filename for this object
  ''' </summary>
  ''' <param name="FI">The fileinfo with the given name</param>
  ''' <returns>Returns the operation result</returns>
  ''' <remarks>If the fileinfo is set by NOTHING, the default filename w'll be used and
  ''' and no current file w'll be referenced!
  ''' </remarks>
  Private Function SetFileData(ByVal FI As System.IO.FileInfo) As Boolean
    Dim mySource As String = "KsHttpForward.SetFileName@" & Me._FileName
    Dim Result As Boolean = True

    Try
      Result = True
      Me.ClearExecpt()
      If FI Is Nothing Then
        Me._MyFile = Nothing
        Me._FileName = "KeineDatei.KFwd"
        mySource = "KsHttpForward.SetFileName@" & Me._FileName
      Else
        FI.Refresh()
        If FI.Exists Then
          Dim myName As String = String.Empty
          Dim xDirSep As String = System.IO.Path.DirectorySeparatorChar
          Dim LastFound As Integer
          Dim DirCount As Integer = 0
          ' Keeps the last folder name and the file name: "C:\q\out\a.KFwd" gives "out\a.KFwd";
          ' with only one separator, as in "C:\a.KFwd", the full path is kept.
          Dim StartPoint As Integer = FI.FullName.Length - 1
          LastFound = FI.FullName.LastIndexOf(xDirSep, StartPoint)
          Do
            If LastFound > 0 Then
              LastFound = FI.FullName.LastIndexOf(xDirSep, StartPoint)
              StartPoint = LastFound - 1
            Else
              LastFound = -1
            End If
            If LastFound > -1 Then DirCount += 1
            If DirCount > 1 Or LastFound < 0 Then Exit Do
          Loop
          If LastFound < 0 Then
            LastFound = 0
          Else
            LastFound += 1
          End If
          Me._FileName = FI.FullName.Substring(LastFound)
          Me._MyFile = FI
        Else
          ' A file that does not exist is treated like Nothing: default name and no current file.
          Me._FileName = "KeineDatei.KFwd"
          Me._MyFile = Nothing
        End If
        mySource = "KsHttpForward.SetFileName@" & Me._FileName
      End If
    Catch ex As Exception
      'Fehlerbehandlung
      Me._LastExcept = ex
      Me._LastSource = mySource
      Me._FileName = "KeineDatei.KFwd"
      Me._MyFile = Nothing
      Result = False
    End Try
    Return Result
  End Function
  ''' <summary>
  ''' Returns the user-defined additional data as single csv-headerline
  ''' </summary>
  ''' <param name="Result">The result of the user-defined daten as single line (csv) as string</param>
  ''' <returns>Returns a booleanvalue if the process wos successfull</returns>
  ''' <remarks>If NO userdefined daten are to be serialized, no result will be given and TRUE is
  ''' the return value!</remarks>
  Protected Overridable Function GetAddData(ByRef Result As String) As Boolean
    Dim mySource As String = "KsHttpForward.GetAddData@" & Me._FileName
    Try
      Me.ClearExecpt
      GetAddData = True
      Result = String.Empty
    Catch ex As Exception
      Me._LastExcept = ex
      Me._LastSource = mySource
      GetAddData = False
    End Try
  End Function
  ''' <summary>
  ''' Reads a user-defined headerline and stores the relevant data in the item
  ''' </summary>
  ''' <param name="Line">The headerkey-value-pair as csv-headerline</param>
  ''' <returns>Returns a booleanvalue if the process wos successfull</returns>
  ''' <remarks>This function w'll be called only for the user-defined datalines!
  ''' No standardised headerline w'll be given!</remarks>
  Protected Overridable Function ReadAddDataLine(ByVal Line As String) As Boolean
    Dim mySource As String = "KsHttpForward.ReadAddDataLine@" & Me._FileName
    Try
      Me.ClearExecpt
      ReadAddDataLine = True
    Catch ex As Exception
      Me._LastExcept = ex
      Me._LastSource = mySource
      ReadAddDataLine = False
    End Try
  End Function

End Class
End Namespace
