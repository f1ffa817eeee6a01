' Holds an ordered, optionally named set of KsDataRow objects and moves it between SQL readers, a
' single text line, files and streams. Rows go into a VB Collection through AddRow. They are keyed
' by RowKey or RowNumber when one is set, and are read back by position, key or number. Every
' writer emits the same layout: an optional $BOS$ start token, an optional $NOS: line with the
' Base64 UTF-8 name, one entry per row from KsDataRow.ToDataLine, then $EOS$. Each reader clears
' the set and parses that layout. It gathers multi-line rows between the KsDataRow row tokens,
' unless each row is a single Base64 line.
Imports System.Data.SqlClient
Imports System.Text
Imports System.IO

Namespace Data

Public Class KsDataRowSet

  ''' <summary>
  ''' Readers match these tokens with StartsWith, so any line that begins with one of them is taken
  ''' as that token; the name token carries its value directly after the colon.
  ''' </summary>
  Private Const cRowSetStart As String = "$BOS$"
  Private Const cRowSetEnd As String = "$EOS$"
  Private Const cRowSetNme As String = "$NOS:"
  ''' <summary>
  ''' Joins entries in single-line output; FromDataLine turns every occurrence back into a line
  ''' break, so the text of a row written into a single line must not contain it.
  ''' </summary>
  Private Const cSep As String = "|"

#Region "Construction"

  ''' <summary>
  ''' A Microsoft.VisualBasic.Collection: positional indexes start at 1 and string keys are compared
  ''' without regard to case. RowCount and every writer's For Each loop follow its insertion order.
  ''' </summary>
  Private _Collection As New Collection()
  Private _RowSetName As String = String.Empty


  Public Sub New()
  End Sub

  Public Sub New(ByRef Reader As SqlDataReader)
    ' The set starts with one row built by KsDataRow.AddField from the reader; a failure there
    ' leaves the set empty because AddRow swallows it.
    Me.AddRow(Reader)
  End Sub

  Public Sub New(ByVal Line As String)
    ' Passing False binds to the FromDataLine(String, ByRef HasError) overload, which parses in
    ' Base64 mode, so Line is expected in the form the short ToDataLine overloads produce.
    Me.FromDataLine(Line, False)
  End Sub



  Public Sub New(ByVal NameOfRowset As String, ByRef Reader As SqlDataReader)
    Me.RowSetName = NameOfRowset
    Me.AddRow(Reader)
  End Sub

  Public Sub New(ByVal NameOfRowset As String, ByVal Line As String)
    ' A name found in Line takes precedence; NameOfRowset is applied only when the parsed text
    ' carried none.
    Me.FromDataLine(Line, False)
    If String.IsNullOrEmpty(Me._RowSetName) Then Me.RowSetName = NameOfRowset
  End Sub

#End Region


#Region "Properties"
  '============================================================================
  ' Properties
  '============================================================================

  ' rowcount in the set
  Public ReadOnly Property RowCount() As Integer
    Get
      Return Me._Collection.Count
    End Get
  End Property

  ' rowsetname
  Public Property RowSetName() As String
    Get
      Return Me._RowSetName
    End Get
    Set(ByVal value As String)
      ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
      ' assigning Nothing gives an empty name instead of throwing. The readers assign the field
      ' directly, so names parsed from data are not trimmed.
      Me._RowSetName = (String.Empty & value).Trim()
    End Set
  End Property

#End Region


#Region "Rows"
  '============================================================================
  ' Rows
  '============================================================================
  Public Sub ClearRowSet()
    ' Clears the name as well as the rows; every reader calls this before parsing, so the previous
    ' content is gone even when parsing then fails.
    Me._Collection.Clear()
    Me._RowSetName = String.Empty
  End Sub

  ''' <summary>
  ''' Central insert used by the other AddRow overloads and by the readers. The key is RowKey when
  ''' set, else RowNumber as text: RowKey "A" with RowNumber 5 is stored under "A", an empty RowKey
  ''' with RowNumber 5 under "5". A row with neither is appended without a key. A key already
  ''' present returns False and leaves the set unchanged; a Nothing row throws inside the Try and
  ''' also yields False.
  ''' </summary>
  Public Function AddRow(ByVal Row As KsDataRow) As Boolean
    Try
      If Not String.IsNullOrEmpty(Row.RowKey) Or (Row.RowNumber <> 0) Then
        Dim TEMP As String = String.Empty
        If (Row.RowNumber <> 0) Then
          TEMP = Row.RowNumber.ToString()
        End If
        If Not String.IsNullOrEmpty(Row.RowKey) Then
          TEMP = Row.RowKey
        End If
        If Not Me._Collection.Contains(TEMP) Then
          Me._Collection.Add(Item:=Row, Key:=TEMP)
        Else
          Return False
        End If
      Else
        Me._Collection.Add(Item:=Row)
      End If
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function


  Public Function AddRow(ByVal DataLine As String) As Boolean
    Try
      Dim _Row As New KsDataRow()
      ' A line that KsDataRow cannot parse adds nothing and returns False.
      If _Row.FromDataLine(DataLine) Then
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function AddRow(ByVal Nbr As Integer, ByVal DataLine As String) As Boolean
    Try
      Dim _Row As New KsDataRow()
      If _Row.FromDataLine(DataLine) Then
        ' Assigned after parsing, so it replaces any number carried in DataLine and becomes the
        ' collection key unless the row has a RowKey.
        _Row.RowNumber = Nbr
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function AddRow(ByVal Key As String, ByVal DataLine As String) As Boolean
    Try
      Dim _Row As New KsDataRow()
      If _Row.FromDataLine(DataLine) Then
        ' Assigned after parsing; a non-empty Key is always the collection key, while an empty one
        ' falls back to the row number as in AddRow(KsDataRow).
        _Row.RowKey = Key
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function AddRow(ByVal Key As String, ByVal Nbr As Integer, ByVal DataLine As String) As Boolean
    Try
      Dim _Row As New KsDataRow()
      If _Row.FromDataLine(DataLine) Then
        _Row.RowKey = Key
        ' The key wins for the collection; the number stays available to the RowNumber search of
        ' Row(Object).
        _Row.RowNumber = Nbr
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function


  Public Function AddRow(ByRef DataReader As SqlDataReader) As Boolean
    Try
      Dim _Row As New KsDataRow()
      If _Row.AddField(DataReader) Then
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' These reader overloads mirror the DataLine ones: values passed as arguments are applied after
  ''' AddField and so replace whatever the row held.
  ''' </summary>
  Public Function AddRow(ByVal Nbr As Integer, ByRef DataReader As SqlDataReader) As Boolean
    Try
      Dim _Row As New KsDataRow()
      If _Row.AddField(DataReader) Then
        _Row.RowNumber = Nbr
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function AddRow(ByVal Key As String, ByRef DataReader As SqlDataReader) As Boolean
    Try
      Dim _Row As New KsDataRow()
      If _Row.AddField(DataReader) Then
        _Row.RowKey = Key
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function AddRow(ByVal Key As String, ByVal Nbr As Integer, ByRef DataReader As SqlDataReader) As Boolean
    Try
      Dim _Row As New KsDataRow()
      If _Row.AddField(DataReader) Then
        _Row.RowKey = Key
        _Row.RowNumber = Nbr
        Return Me.AddRow(_Row)
      Else
        Return False
      End If
    Catch ex As Exception
      Return False
    End Try
  End Function

  Public Function RemoveRow(ByVal Index As Integer) As Boolean
    Try
      ' Index is a 1-based position, not a key or RowNumber; an out-of-range index is caught and
      ' returns False.
      Me._Collection.Remove(Index)
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Positional and 1-based; an Integer argument binds here rather than to the Object overload, so
  ''' Row(5) is the fifth row, not RowNumber 5. Out of range gives Nothing.
  ''' </summary>
  Default Public ReadOnly Property Row(ByVal Index As Integer) As KsDataRow
    Get
      Try
        Return DirectCast(Me._Collection(Index), KsDataRow)
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

  ' currently no fits for dictionary
  Default Public ReadOnly Property Row(ByVal NbrKey As Object) As KsDataRow
    Get
      Try
        Dim index As Integer = 0
        Dim key As String = String.Empty
        ' A String is used as a key, and a missing key makes the Collection throw, caught as
        ' Nothing. Byte, SByte, Short, UShort and Integer become a number, which is tried first as
        ' the text key and then searched by RowNumber in insertion order, the first match winning.
        ' For example, a boxed 7 returns the row keyed "7", else the first row with RowNumber 7.
        ' Zero, an empty string and other types such as Long return Nothing.
        Select Case True
          Case (TypeOf NbrKey Is String)
            key = CStr(NbrKey)
          Case (TypeOf NbrKey Is Byte)
            index = CByte(NbrKey)
          Case (TypeOf NbrKey Is SByte)
            index = CSByte(NbrKey)
          Case (TypeOf NbrKey Is Short)
            index = CShort(NbrKey)
          Case (TypeOf NbrKey Is UShort)
            index = CUShort(NbrKey)
          Case (TypeOf NbrKey Is Integer)
            index = CInt(NbrKey)
          Case Else
            Return Nothing
        End Select

        If String.IsNullOrEmpty(key) Then
          If (index <> 0) Then
            If Me._Collection.Contains(index.ToString()) Then
              Return DirectCast(Me._Collection(index.ToString()), KsDataRow)
            Else
              Dim Tmp As KsDataRow = Nothing
              For Each R As KsDataRow In Me._Collection
                If (R.RowNumber = index) Then
                  Tmp = R
                  Exit For
                End If
              Next
              Return Tmp
            End If
          Else
            Return Nothing
          End If
        Else
          Return DirectCast(Me._Collection(key), KsDataRow)
        End If
      Catch ex As Exception
        Return Nothing
      End Try
    End Get
  End Property

#End Region


#Region "Line IO"
  '============================================================================
  ' Input and output of DataRowSets via Lines
  '============================================================================

  Public Overloads Function ToDataLine(ByVal WithLines As Boolean) As String

    ' False as the third argument binds to the overload with ByRef HasError, which switches Base64
    ' on; both short overloads therefore write Base64 rows and discard the error flag.
    Return Me.ToDataLine(WithLines, False, False)
  End Function

  Public Overloads Function ToDataLine(ByVal WithLines As Boolean, _
                                       ByVal UseExtended As Boolean) As String

    Return Me.ToDataLine(WithLines, UseExtended, False)
  End Function

  Public Overloads Function ToDataLine(ByVal WithLines As Boolean, _
                                       ByVal UseExtended As Boolean, _
                                       ByRef HasError As Boolean) As String

    Return Me.ToDataLine(WithLines, UseExtended, True, HasError)
  End Function


  Public Overloads Function ToDataLine(ByVal WithLines As Boolean, _
                                       ByVal UseExtended As Boolean, _
                                       ByVal IsBase64 As Boolean, _
                                       ByRef HasError As Boolean) As String

    ' Rows come from KsDataRow.ToDataLine(UseExtended, IsBase64, HasError); the first row that
    ' sets HasError stops the loop and empties the whole result. With WithLines each part ends in
    ' a line break; otherwise each part but the end token is followed by the separator. For
    ' example, a set named "A" with one row R, without lines, gives $BOS$|$NOS:QQ==|R|$EOS$.
    Try
      Dim b As New StringBuilder()

      ' A named set always gets the start and end tokens, because the name can only travel between
      ' them.
      If Not UseExtended Then
        ' isrowsetname nor empty
        UseExtended = Not String.IsNullOrEmpty(Me._RowSetName)
      End If

      If UseExtended Then

        ' write rowSetstart
        If WithLines Then
          b.AppendLine(cRowSetStart)
          If Not String.IsNullOrEmpty(Me._RowSetName) Then
            ' The name is stored as Base64 of its UTF-8 bytes, so it never contains the separator
            ' or a line break.
            b.AppendLine(cRowSetNme & Convert.ToBase64String((New UTF8Encoding).GetBytes(Me._RowSetName)))
          End If
        Else
          b.Append(cRowSetStart & cSep)
          If Not String.IsNullOrEmpty(Me._RowSetName) Then
            b.Append(cRowSetNme & Convert.ToBase64String((New UTF8Encoding).GetBytes(Me._RowSetName)) & cSep)
          End If
        End If
      End If

      ' write rows
      For Each Row As KsDataRow In Me._Collection
        If WithLines Then
          b.AppendLine(Row.ToDataLine(UseExtended, IsBase64, HasError))
        Else
          b.Append(Row.ToDataLine(UseExtended, IsBase64, HasError) & cSep)
        End If
        If HasError Then
          Exit For
        End If
      Next

      ' write rowsetend
      If UseExtended And (Not HasError) Then
        If WithLines Then
          b.AppendLine(cRowSetEnd)
        Else
          b.Append(cRowSetEnd)
        End If
      End If

      If Not HasError Then
        Return b.ToString()
      Else
        Return String.Empty
      End If

    Catch ex As Exception
      ' Any exception is reported like a row error: flag set and empty text.
      HasError = True
      Return String.Empty
    End Try
  End Function


  Public Overloads Function FromDataLine(ByVal Line As String) As Boolean
    ' Same binding as in the constructor: this ends in Base64 mode with the error flag discarded.
    Return Me.FromDataLine(Line, False)
  End Function

  Public Overloads Function FromDataLine(ByVal DataLine As String, _
                                         ByRef HasError As Boolean) As Boolean
    Return Me.FromDataLine(DataLine, True, HasError)
  End Function

  Public Overloads Function FromDataLine(ByVal DataLine As String, _
                                         ByVal IsBase64 As Boolean, _
                                         ByRef HasError As Boolean) As Boolean

    ' every separator is replaced by CrLf to read via StringReader
    ' => no line endings allowed!!!
    Try
      ' Single-line and multi-line input are then read alike. In Base64 mode each non-empty line
      ' that is not a token is one row. Otherwise lines are gathered from a
      ' KsDataRow.TokkenRowStart line through a TokkenRowEnd line and parsed together. Reading
      ' stops at the end token, at the end of the text, or when a row sets HasError.
      DataLine = DataLine.Replace(cSep, vbNewLine)

      Dim sr As New StringReader(DataLine)
      Dim sb As StringBuilder = Nothing
      Dim TEMP As String = Nothing
      Dim ROW As KsDataRow = Nothing
      Me.ClearRowSet()

      ' read line by line
      Do
        TEMP = sr.ReadLine()
        ' is Line
        If TEMP IsNot Nothing Then
          Select Case True
            Case TEMP.StartsWith(cRowSetStart)
              'do nothing
            Case TEMP.StartsWith(cRowSetNme)
              ' The name is the rest of the line after the token; invalid Base64 throws and is
              ' caught as a failed parse.
              Me._RowSetName = New UTF8Encoding().GetString( _
                         Convert.FromBase64String(TEMP.Substring(cRowSetNme.Length)))
            Case TEMP.StartsWith(cRowSetEnd)
              'rowset ready, cancel loop
              TEMP = Nothing
            ' Tested only after the set tokens, so those tokens still frame Base64 rows.
            Case (IsBase64)
              ' rowdata is base64Line, just add to set
              If Not String.IsNullOrEmpty(TEMP) Then
                ROW = New KsDataRow()
                ROW.FromDataLine(TEMP, IsBase64, HasError)
                If Not HasError Then
                  ' AddRow's result is not checked: a row whose key is already present is dropped
                  ' without setting HasError.
                  Me.AddRow(ROW)
                End If
              End If

            Case Else
              ' !!!! due to the multiline datarow, rowstart rowend regex must be read
              Select Case True
                ' Each row start replaces the buffer, discarding whatever had been gathered before
                ' it.
                Case TEMP.StartsWith(KsDataRow.TokkenRowStart)
                  ' start row
                  sb = New StringBuilder()
                  sb.AppendLine(TEMP)

                Case TEMP.StartsWith(KsDataRow.TokkenRowEnd)
                  ' end row and add to set
                  sb.AppendLine(TEMP)
                  ROW = New KsDataRow()
                  ' The buffered lines, start and end included, are parsed in plain mode; a
                  ' failure sets HasError and ends the loop.
                  If ROW.FromDataLine(sb.ToString(), False, HasError) Then
                    Me.AddRow(ROW)
                  End If

                Case Else
                  ' add line
                  sb.AppendLine(TEMP)
              End Select

          End Select
        End If

      Loop Until TEMP Is Nothing Or HasError

      Return (Not HasError)

    Catch ex As Exception
      HasError = True
      Return False
    End Try

  End Function

#End Region


#Region "SubClass handling"
  '============================================================================
  ' Subclass handling for overridden functionality 
  ' DO NOT OVERRIDE ToDataLine and FromDataLine
  '============================================================================

  Protected Overridable Function ToSpecialObj(ByRef IsOk As Boolean) As Object
    ' do nothing und give information that nothing happend
    IsOk = False
    Return Nothing
  End Function

  ''' <summary>
  ''' Returns False for any DtaObj, including Nothing, unless a subclass overrides it.
  ''' </summary>
  Protected Overridable Function FromSpecialObj(ByVal DtaObj As Object) As Boolean
    ' do nothing und give information that nothing happend
    Return False
  End Function

#End Region


#Region "FileHandling"
  '============================================================================
  ' Filehandling
  '============================================================================

  Public Function ToDataFile(ByVal FileName As String) As Boolean

    ' Files are framed by default, unlike ToDataLine, where tokens appear only for a named set.
    Return Me.ToDataFile(FileName, True)
  End Function
  ''' <summary>
  ''' Writes one plain-mode row per line (IsBase64 False), the layout FromDataFile reads. An
  ''' existing file is truncated before anything is written, so a row error leaves partial content
  ''' and returns False. A missing file gets its directory created first. New UTF8Encoding() writes
  ''' no byte order mark.
  ''' </summary>
  Public Function ToDataFile(ByVal FilePathName As String, ByVal UseExtended As Boolean) As Boolean

    Dim Fs As FileStream = Nothing
    Dim Fw As StreamWriter = Nothing
    Try
      Dim HasError As Boolean = False

      ' give stream access 
      ' create path if not existing
      Dim FI As New FileInfo(FilePathName)
      If FI.Exists Then
        Fs = New FileStream(FilePathName, FileMode.Truncate)
      Else
        If Not FI.Directory.Exists Then
          FI.Directory.Create()
        End If
        Fs = New FileStream(FilePathName, FileMode.CreateNew)
      End If
      FI = Nothing
      Fw = New StreamWriter(Fs, New UTF8Encoding())


      If Not UseExtended Then
        ' isrowsetname nor empty
        UseExtended = Not String.IsNullOrEmpty(Me._RowSetName)
      End If

      ' write rowSetstart
      If UseExtended Then
        Fw.WriteLine(cRowSetStart)
        If Not String.IsNullOrEmpty(Me._RowSetName) Then
          Fw.WriteLine(cRowSetNme & Convert.ToBase64String((New UTF8Encoding).GetBytes(Me._RowSetName)))
        End If
      End If
      ' write rows
      For Each Row As KsDataRow In Me._Collection
        Fw.WriteLine(Row.ToDataLine(UseExtended, False, HasError))
        If HasError Then
          Exit For
        End If
      Next
      ' write rowsetend
      If UseExtended And (Not HasError) Then
        Fw.WriteLine(cRowSetEnd)
      End If

      Return Not HasError
    Catch ex As Exception
      Return False
    Finally
      ' File central, make sure to clear everything
      If Fw IsNot Nothing Then
        ' The writer is flushed before the stream is closed so its buffered text reaches the file;
        ' each call has its own Try, so one failure still lets the rest run.
        Try : Fw.Flush() : Catch ex As Exception : End Try
        Try : Fw.Close() : Catch ex As Exception : End Try
        Try : Fw.Dispose() : Catch ex As Exception : End Try
        Fw = Nothing
      End If
      If Fs IsNot Nothing Then
        Try
          ' Closing the writer already closed the stream, which makes CanWrite False and skips
          ' this flush.
          If Fs.CanWrite Then Fs.Flush()
        Catch ex As Exception
        End Try
        Try : Fs.Close() : Catch ex As Exception : End Try
        Try : Fs.Dispose() : Catch ex As Exception : End Try
        Fs = Nothing
      End If
    End Try
  End Function


  ''' <summary>
  ''' A missing file returns False before ClearRowSet, so the current rows and name stay. Once the
  ''' file is opened, the set is cleared and refilled. Start and end tokens are optional here: a
  ''' file without them still loads, and True only means no row failed.
  ''' </summary>
  Public Function FromDataFile(ByVal FilePathName As String) As Boolean

    Dim Fs As FileStream = Nothing
    Dim Sr As StreamReader = Nothing
    Try
      Dim HasError As Boolean = False

      ' open existing File
      Dim FI As New FileInfo(FilePathName)
      If FI.Exists Then
        ' FileShare.Read lets other readers open the file meanwhile but keeps writers out while it
        ' loads.
        Fs = New FileStream(FilePathName, FileMode.Open, FileAccess.Read, FileShare.Read)
      Else
        Return False
      End If
      FI = Nothing
      Sr = New StreamReader(Fs, New UTF8Encoding())

      Dim TEMP As String = Nothing
      Dim ROW As KsDataRow = Nothing
      Dim sb As StringBuilder = Nothing
      Me.ClearRowSet()

      ' read line by line
      Do
        TEMP = Sr.ReadLine()
        ' is Line
        If TEMP IsNot Nothing Then

          Select Case True
            Case TEMP.StartsWith(cRowSetStart)
              'do nothing
            Case TEMP.StartsWith(cRowSetNme)
              Me._RowSetName = New UTF8Encoding().GetString( _
                         Convert.FromBase64String(TEMP.Substring(cRowSetNme.Length)))
            ' Lines after the end token are never read.
            Case TEMP.StartsWith(cRowSetEnd)
              'rowset ready, cancel loop
              TEMP = Nothing
            ' There is no Base64 case here; rows must be in the multi-line form ToDataFile writes.
            Case Else
              ' !!!! due to the multiline datarow, rowstart rowend regex must be read
              Select Case True
                Case TEMP.StartsWith(KsDataRow.TokkenRowStart)
                  ' start row
                  sb = New StringBuilder()
                  sb.AppendLine(TEMP)

                Case TEMP.StartsWith(KsDataRow.TokkenRowEnd)
                  ' end row and add to set
                  sb.AppendLine(TEMP)
                  ROW = New KsDataRow()
                  If ROW.FromDataLine(sb.ToString(), False, HasError) Then
                    Me.AddRow(ROW)
                  End If

                Case Else
                  ' add line
                  sb.AppendLine(TEMP)
              End Select
          End Select
        End If

      Loop Until TEMP Is Nothing Or HasError

      Return Not HasError

    Catch ex As Exception
      Return False
    Finally
      If Sr IsNot Nothing Then
        Try : Sr.Close() : Catch ex As Exception : End Try
        Try : Sr.Dispose() : Catch ex As Exception : End Try
        Sr = Nothing
      End If
      If Fs IsNot Nothing Then
        Try : Fs.Close() : Catch ex As Exception : End Try
        Try : Fs.Dispose() : Catch ex As Exception : End Try
        Fs = Nothing
      End If
    End Try
  End Function

#End Region


#Region "Streamhandling"
  ''' <summary>
  ''' DO NOT use StreamWriter.WriteLine and StreamReaderReadLine
  ''' </summary>
  ''' <remarks>needs more than neccesary memory and looses the last empty line and last linechange
  ''' Use own Readline (ReadStreamLine)</remarks>

  Public Function ToDataStream(ByVal Strm As Stream) As Boolean
    ' Stream output is framed by default.
    Return Me.ToDataStream(Strm, True)
  End Function

  ''' <summary>
  ''' Same layout as ToDataFile, written to a stream the caller keeps. The writer is flushed but
  ''' never closed or disposed, so the stream stays open after the end token. A Nothing or read-only
  ''' stream returns False before anything is written.
  ''' </summary>
  Public Function ToDataStream(ByVal Strm As Stream, ByVal UseExtended As Boolean) As Boolean

    Dim Sw As StreamWriter = Nothing
    Try
      Dim HasError As Boolean = False

      If Strm Is Nothing Then Return False
      If Not Strm.CanWrite Then Return False

      Sw = New StreamWriter(Strm, New UTF8Encoding())

      If Not UseExtended Then
        ' isrowsetname nor empty
        UseExtended = Not String.IsNullOrEmpty(Me._RowSetName)
      End If


      ' write rowSetstart
      If UseExtended Then
        Sw.WriteLine(cRowSetStart)
        If Not String.IsNullOrEmpty(Me._RowSetName) Then
          Sw.WriteLine(cRowSetNme & Convert.ToBase64String((New UTF8Encoding).GetBytes(Me._RowSetName)))
        End If
      End If
      ' write rows
      For Each Row As KsDataRow In Me._Collection
        Sw.WriteLine(Row.ToDataLine(UseExtended, False, HasError))
        If HasError Then
          Exit For
        End If
      Next
      ' write rowsetend
      If UseExtended And (Not HasError) Then
        Sw.WriteLine(cRowSetEnd)
      End If
      ' Needed because the writer is never closed, so its buffered text would otherwise stay in
      ' it.
      Sw.Flush()

      Return Not HasError
    Catch ex As Exception
      Return False
    End Try
  End Function


  ''' <summary>
  ''' Unlike FromDataFile, this returns True only when both the start and the end token were seen
  ''' and no row failed. A stream cut off before $EOS$ reports False, while the rows read so far
  ''' remain in the set.
  ''' </summary>
  Public Function FromDataStream(ByVal Strm As Stream) As Boolean

    Try
      Dim HasError As Boolean = False

      If Strm Is Nothing Then Return False
      If Not Strm.CanRead Then Return False

      Dim U8 As New UTF8Encoding()
      Dim TEMP As String = Nothing
      Dim ROW As KsDataRow = Nothing
      Dim sb As StringBuilder = Nothing
      Dim rowsetstarted As Boolean = False
      Dim rowsetended As Boolean = False

      Me.ClearRowSet()

      ' read line by line
      Do
        ' Reading byte by byte leaves the stream right behind the end token's line break, where a
        ' buffering StreamReader would have read ahead, so the caller can go on reading following
        ' data.
        TEMP = Me.ReadStreamLine(Strm, U8)

        ' is Line
        If TEMP IsNot Nothing Then

          Select Case True
            Case TEMP.StartsWith(cRowSetStart)
              rowsetstarted = True
            Case TEMP.StartsWith(cRowSetNme)
              Me._RowSetName = New UTF8Encoding().GetString( _
                         Convert.FromBase64String(TEMP.Substring(cRowSetNme.Length)))
            Case TEMP.StartsWith(cRowSetEnd)
              'rowset ready, cancel loop
              rowsetended = True
              TEMP = Nothing
            Case Else
              ' !!!! due to the multiline datarow, rowstart rowend regex must be read
              Select Case True
                Case TEMP.StartsWith(KsDataRow.TokkenRowStart)
                  ' start row
                  sb = New StringBuilder()
                  sb.AppendLine(TEMP)

                Case TEMP.StartsWith(KsDataRow.TokkenRowEnd)
                  ' end row and add to set
                  sb.AppendLine(TEMP)
                  ROW = New KsDataRow()
                  If ROW.FromDataLine(sb.ToString(), False, HasError) Then
                    Me.AddRow(ROW)
                  End If

                Case Else
                  ' add line
                  sb.AppendLine(TEMP)
              End Select
          End Select
        End If

      Loop Until TEMP Is Nothing Or HasError

      Return (Not HasError) And rowsetstarted And rowsetended

    Catch ex As Exception
      Return False
    End Try
  End Function


  ''' <summary>
  ''' getStringLine from stream
  ''' </summary>
  ''' <returns>string without linendings or empty string on eof</returns>
  ''' <remarks></remarks>
  ''' 
  Private Function ReadStreamLine(ByVal Strm As Stream, ByVal Enc As Encoding) As String

    Dim MemS As MemoryStream = Nothing
    Try
      MemS = New MemoryStream()
      Dim b As Integer = 0
      Dim c As Integer = 0
      Dim eofreached As Boolean = False
      'start reading
      Do
        b = Strm.ReadByte()
        Select Case b
          Case 10, 13
            ' lineending
            c = Strm.ReadByte()
            Select Case c
              Case 10, 13
                ' Ends the outer loop with eofreached still False, so the gathered line is
                ' returned.
                b = -1
              Case Is > 0
                ' no linechange, reset in stream and use now
                Strm.Position -= 1
              Case Else
                ' Eof
                eofreached = True
            End Select

          Case Is > 0
            ' else 
            MemS.WriteByte(CByte(b))

          ' Reaching the end of the stream makes the function return Nothing, which the readers
          ' take as end of input.
          Case Is < 0
            ' Eof
            eofreached = True
        End Select
        'loopuntil
      Loop Until (b < 0)

      If eofreached Then
        Return Nothing
      End If
      Return Enc.GetString(MemS.ToArray())

    Catch ex As Exception
      Return Nothing
    Finally
      If MemS IsNot Nothing Then
        Try : MemS.Close() : Catch ex As Exception : End Try
        Try : MemS.Dispose() : Catch ex As Exception : End Try
        MemS = Nothing
      End If
    End Try
  End Function

#End Region


#Region "Headerhandling"
  '============================================================================
  ' Static Header 
  '============================================================================

  Public Shared ReadOnly Property TokkenRowSetStart() As String
    Get
      ' These shared properties expose the layout constants so other code can recognise or build
      ' the framing without an instance.
      Return cRowSetStart
    End Get
  End Property
  Public Shared ReadOnly Property TokkenRowSetEnd() As String
    Get
      Return cRowSetEnd
    End Get
  End Property
  Public Shared ReadOnly Property TokkenRowSetName() As String
    Get
      Return cRowSetNme
    End Get
  End Property
  Public Shared ReadOnly Property TokkenRowSeparator() As String
    Get
      Return cSep
    End Get
  End Property

  ''' <summary>
  ''' Produces the header text that ToDataFile and ToDataStream write: the start token, then the
  ''' Base64 name line if the trimmed name is not empty, each followed by vbNewLine. With rows from
  ''' KsDataRow.ToDataLine and CreateFooter it builds text that FromDataFile and FromDataStream
  ''' accept; for example, CreateHeader(" A ") gives $BOS$, then $NOS:QQ==.
  ''' </summary>
  Public Shared Function CreateHeader(ByVal RowSetName As String) As String

    Try
      Dim INS As String = cRowSetStart & vbNewLine
      RowSetName = (String.Empty & RowSetName).Trim()
      If Not String.IsNullOrEmpty(RowSetName) Then
        INS = INS & cRowSetNme & Convert.ToBase64String((New UTF8Encoding).GetBytes(RowSetName)) _
               & vbNewLine
      End If
      Return INS
    Catch ex As Exception
      Return String.Empty
    End Try

  End Function

  Public Shared Function CreateFooter() As String
    Try
      Return cRowSetEnd & vbNewLine
    Catch ex As Exception
      Return String.Empty
    End Try
  End Function

#End Region


End Class

End Namespace
