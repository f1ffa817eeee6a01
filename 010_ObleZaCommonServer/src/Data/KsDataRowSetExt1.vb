' Holds an ordered set of KsDataRowExt1 rows and converts it to and from a line-based text format.
' The format is an optional "$BOS$" line, an optional "$NOS:" line with the set name as Base64 of
' its UTF-8 bytes, one serialized row or row block per entry, and a closing "$EOS$" line. The
' AddRow overloads file each row in a VB Collection under its RowKey or RowNumber text, so the Row
' properties can find it by position, key or number. Every writer emits the header, lets each row
' serialize itself, then adds the footer, and each reader first clears the set, name included,
' before rebuilding it. The add, remove, lookup and conversion members catch their own exceptions
' and report failure as False, a HasError flag, an empty string or Nothing.
Option Strict On
Imports System.Security.Permissions
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System
Imports System.IO
Imports System.IO.Compression
Imports System.Text

Namespace Data

    ''' <summary>
    ''' Collection of rows aka a data-table
    ''' </summary>
    ''' <remarks></remarks>
    Public Class KsDataRowSetExt1

        ' Start- and end-tokkens
        Private Const cRowSetStart As String = "$BOS$"
        Private Const cRowSetEnd As String = "$EOS$"
        ''' <summary>
        ''' The name line is this token followed directly by the Base64 text of the name, with no
        ''' separator in between.
        ''' </summary>
        Private Const cRowSetNme As String = "$NOS:"
        ''' <summary>
        ''' When FromDataLine reads, it turns every occurrence of this separator into a line break,
        ''' so a "|" inside a row's own text also splits that row.
        ''' </summary>
        Private Const cSep As String = "|"

        ''' <summary>
        ''' Microsoft.VisualBasic.Collection is 1-based, and its string keys are compared without
        ''' regard to case, so the keys "A" and "a" collide in AddRow.
        ''' </summary>
        Private _Collection As New Collection
        Private _RowSetName As String = String.Empty

        ''' <summary>
        ''' Constructor for an empty RowSet
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
            ' nothing to do
        End Sub

        ''' <summary>
        ''' Constructor for one unnamed row
        ''' </summary>
        ''' <param name="Reader">the datareader which represents the row</param>
        ''' <remarks></remarks>
        Public Sub New(ByRef Reader As SqlClient.SqlDataReader)
            ' The Boolean from AddRow is dropped, so if the reader cannot be turned into a row,
            ' the set is simply left empty.
            AddRow(Reader)
        End Sub

        ''' <summary>
        ''' Constructor for one unnamed row
        ''' </summary>
        ''' <param name="Line">line to add</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Line As String)
            ' This uses the Base64 one-row-per-line reading mode. Passing Nothing to the ByRef
            ' HasError parameter gives a temporary False that is thrown away, so a caller can only
            ' detect a failure through RowCount.
            FromDataLine(Line, Nothing)
        End Sub

        ''' <summary>
        ''' Constructor for a rowset with name
        ''' </summary>
        ''' <param name="NameOfRowset">name of this rowset</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal NameOfRowset As String, ByRef Reader As SqlClient.SqlDataReader)
            RowSetName = NameOfRowset
            AddRow(Reader)
        End Sub

        ''' <summary>
        ''' Constructor for a named rowset with one unnamed row
        ''' </summary>
        ''' <param name="NameOfRowset">name of this rowset</param>
        ''' <param name="Line">line to add</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal NameOfRowset As String, ByVal Line As String)
            ' The line is parsed first because FromDataLine clears the name. A "$NOS:" name inside
            ' the line therefore wins, and NameOfRowset is used only when the line carried none.
            FromDataLine(Line, Nothing)
            If String.IsNullOrEmpty(_RowSetName) Then RowSetName = NameOfRowset
        End Sub

        ''' <summary>
        ''' Number of rows
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property RowCount() As Integer
            Get
                ' Rows added without a key or number are counted too.
                Return _Collection.Count
            End Get
        End Property

        ''' <summary>
        ''' Name of this rowset
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property RowSetName() As String
            Get
                Return _RowSetName
            End Get
            Set(ByVal Value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim runs, so the
                ' field never holds Nothing. For example, "  Orders " is stored as "Orders".
                _RowSetName = (String.Empty & Value).Trim
            End Set
        End Property

        ''' <summary>
        ''' Clear all rows
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub ClearRowSet()
            ' Readers call this before parsing, so a reused instance never keeps rows from an
            ' earlier load.
            _Collection.Clear()
            ' Resetting the name here also means the writers stop forcing the extended format
            ' until a new name is set.
            _RowSetName = String.Empty
        End Sub

        ''' <summary>
        ''' Adds a row to the collection
        ''' </summary>
        ''' <param name="Row">the row</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal Row As KsDataRowExt1) As Boolean
            ' Modify de name of the row
            Dim sKey As String
            Dim bNbr As Integer
            Try
                ' A RowKey takes precedence over a RowNumber. For example, RowNumber 7 with an
                ' empty RowKey is filed under "7", while RowKey "abc" with RowNumber 7 is filed
                ' under "abc".
                If Not (String.IsNullOrEmpty(Row.RowKey) = True) Or Not (Row.RowNumber = 0) Then
                    sKey = String.Empty
                    If Not (Row.RowNumber = 0) Then
                        bNbr = Row.RowNumber
                        sKey = bNbr.ToString
                    End If
                    If Not (String.IsNullOrEmpty(Row.RowKey) = True) Then
                        sKey = Row.RowKey
                    End If
                    ' A duplicate key is refused, and the row is not added at all, so callers must
                    ' check the result to avoid silently losing rows.
                    If _Collection.Contains(sKey) = False Then
                        _Collection.Add(Row, sKey)
                    Else
                        Return False
                    End If
                Else
                    ' No key, nor a number
                    _Collection.Add(Row)
                End If
                Return True
            Catch ex As Exception
                ' Any exception, such as a Row of Nothing, is reported as False and leaves the set
                ' unchanged.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a named row to the collection
        ''' </summary>
        ''' <param name="DataLine">the line to add</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal DataLine As String) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                ' The row is stored only if its own parser accepts the line. The single-argument
                ' FromDataLine of the row decides which text form it accepts.
                If oRow.FromDataLine(DataLine) = True Then
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a named row to the collection
        ''' </summary>
        ''' <param name="Nbr">row-number</param>
        ''' <param name="DataLine">the line to add</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal Nbr As Integer, ByVal DataLine As String) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                If oRow.FromDataLine(DataLine) = True Then
                    ' The number is set after parsing, so it overrides any number the line itself
                    ' carried and therefore decides the collection key when no RowKey is present.
                    oRow.RowNumber = Nbr
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a named row to the collection
        ''' </summary>
        ''' <param name="Key">row-key</param>
        ''' <param name="DataLine">the line to add</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal Key As String, ByVal DataLine As String) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                If oRow.FromDataLine(DataLine) = True Then
                    ' The key is assigned after parsing, so it replaces any key from the line. An
                    ' empty Key makes the row fall back to its RowNumber, or to no key at all.
                    oRow.RowKey = Key
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a named row to the collection
        ''' </summary>
        ''' <param name="Key">row-key</param>
        ''' <param name="Nbr">row-number</param>
        ''' <param name="DataLine">the line to add</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal Key As String, ByVal Nbr As Integer, ByVal DataLine As String) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                If oRow.FromDataLine(DataLine) = True Then
                    ' Both values override the parsed ones. Because the key is non-empty whenever
                    ' one is given, it, not Nbr, becomes the collection key, while Nbr stays on
                    ' the row for the number scan in the Row property.
                    oRow.RowKey = Key
                    oRow.RowNumber = Nbr
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a row to the collection
        ''' </summary>
        ''' <param name="DataReader">the reader which posses of rows</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                ' The row is filled from the reader through its own AddField. Nothing is stored
                ' when AddField reports failure.
                If oRow.AddField(DataReader) = True Then
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a named row to the collection
        ''' </summary>
        ''' <param name="Nbr">row-number</param>
        ''' <param name="DataReader">the reader which posses of rows</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal Nbr As Integer, ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                If oRow.AddField(DataReader) = True Then
                    ' The number is applied after the fields are read, so it becomes the
                    ' collection key unless the row also has a RowKey.
                    oRow.RowNumber = Nbr
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a named row to the collection
        ''' </summary>
        ''' <param name="Key">row-key</param>
        ''' <param name="DataReader">the reader which posses of rows</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal Key As String, ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                If oRow.AddField(DataReader) = True Then
                    ' The explicit key overrides whatever AddField may have put on the row.
                    oRow.RowKey = Key
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Adds a named row to the collection
        ''' </summary>
        ''' <param name="Key">row-key</param>
        ''' <param name="Nbr">row-number</param>
        ''' <param name="DataReader">the reader which posses of rows</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function AddRow(ByVal Key As String, ByVal Nbr As Integer, ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim oRow As New KsDataRowExt1
                If oRow.AddField(DataReader) = True Then
                    ' The key wins as the collection key, and Nbr is kept for lookups by number.
                    oRow.RowKey = Key
                    oRow.RowNumber = Nbr
                    Return AddRow(oRow)
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Remove a row - !!don't use for while reading!!
        ''' </summary>
        ''' <param name="Index">Index-number of the row to remove</param>
        ''' <returns>success</returns>
        ''' <remarks></remarks>
        Public Function RemoveField(ByVal Index As Integer) As Boolean
            Try
                ' Positions are 1-based, and later rows shift down by one after a removal. An
                ' index taken before the call therefore points at a different row afterwards. An
                ' out-of-range index returns False.
                _Collection.Remove(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns a row by number (1)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property Row(ByVal Index As Integer) As KsDataRowExt1
            Get
                Try
                    ' Index is a 1-based position, not a RowNumber. Zero or a value above RowCount
                    ' ends in the catch and yields Nothing.
                    Return CType(_Collection(Index), KsDataRowExt1)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns a row by number (2)
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property Row(ByVal NbrKey As Object) As KsDataRowExt1
            Get
                ' An argument whose static type is Integer, or a narrower integer type, binds to
                ' the Integer overload above and means a position. This overload sees numbers only
                ' when the argument is typed as Object, and then treats them as RowNumber values.
                Try
                    Dim nNbr As Integer = 0 ' Int32
                    Dim sKey As String = String.Empty ' String
                    ' Test key-type
                    Select Case True
                        Case TypeOf (NbrKey) Is String
                            sKey = CType(NbrKey, String)
                        Case TypeOf (NbrKey) Is Byte
                            nNbr = CType(NbrKey, Byte)
                        Case TypeOf (NbrKey) Is SByte
                            nNbr = CType(NbrKey, SByte)
                        Case TypeOf (NbrKey) Is Int16
                            nNbr = CType(NbrKey, Int16)
                        Case TypeOf (NbrKey) Is UInt16
                            nNbr = CType(NbrKey, UInt16)
                        Case TypeOf (NbrKey) Is Int32
                            nNbr = CType(NbrKey, Int32)
                        ' Types outside the listed ones, such as Int64, Decimal or Double, are not
                        ' looked up at all.
                        Case Else
                            Return Nothing
                    End Select
                    ' if no string, find by number
                    If String.IsNullOrEmpty(sKey) = True Then
                        ' Zero, and an empty string key, which also lands here because nNbr stays
                        ' 0, mean "no row". Rows without a number are therefore never found this
                        ' way.
                        If nNbr = 0 Then Return Nothing
                        ' Rows added with only a RowNumber are keyed by its text, so the number 5
                        ' first tries the key "5". A row whose RowKey is literally "5" would also
                        ' match here.
                        If _Collection.Contains(nNbr.ToString) = True Then
                            ' First find by key
                            ' Key is string-number
                            Return CType(_Collection(nNbr.ToString), KsDataRowExt1)
                        Else
                            ' if not found
                            Dim oBackRef As KsDataRowExt1 = Nothing
                            ' The fallback covers rows filed under a RowKey that still carry a
                            ' RowNumber. It is a linear scan that returns the first match in
                            ' insertion order, or Nothing.
                            For Each oRow As KsDataRowExt1 In _Collection
                                ' Inspect every row in a RowSet
                                If oRow.RowNumber = nNbr Then
                                    ' find by number
                                    oBackRef = oRow
                                    Exit For
                                End If
                            Next
                            Return oBackRef
                        End If
                    Else
                        ' Find by name
                        Return CType(_Collection(sKey), KsDataRowExt1)
                    End If
                Catch ex As Exception
                    ' A string key that is not in the collection makes the collection throw, which
                    ' ends here as Nothing.
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Returns all data of this row in one string with CRLF
        ''' </summary>
        ''' <returns>Data-line</returns>
        ''' <remarks></remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean) As String

            ' Nothing is passed for the ByRef HasError, so the error flag is discarded. An error
            ' still shows up as an empty result. The call chain ends with IsBase64 True.
            Return ToDataLine(WithLines, False, Nothing)
        End Function

        ''' <summary>
        ''' Returns all data of this rowset in one string with CRLF etc.
        ''' </summary>
        ''' <returns>Data-line</returns>
        ''' <remarks></remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean, ByVal UseExtended As Boolean) As String
            ' The error flag is discarded here as well.
            Return ToDataLine(WithLines, UseExtended, Nothing)
        End Function

        ''' <summary>
        ''' Returns all data of this row in one string with CRLF
        ''' </summary>
        ''' <returns>Data-line</returns>
        ''' <remarks></remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean, ByVal UseExtended As Boolean, ByRef HasError As Boolean) As String
            ' Base64 row encoding is the default for every ToDataLine overload that does not take
            ' IsBase64.
            Return ToDataLine(WithLines, UseExtended, True, HasError)
        End Function

        ''' <summary>
        ''' Returns all data of this row in one string with CRLF
        ''' </summary>
        ''' <returns>Data-line</returns>
        ''' <remarks></remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean, ByVal UseExtended As Boolean, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As String
            Try
                Dim oBuilder As New StringBuilder()
                Dim oRow As KsDataRowExt1

                ' A named set is always written in extended form, because the name can only travel
                ' in the "$NOS:" header line.
                If UseExtended = False Then UseExtended = Not String.IsNullOrEmpty(_RowSetName)
                If UseExtended = True Then
                    If WithLines = True Then
                        oBuilder.AppendLine(cRowSetStart)
                        If String.IsNullOrEmpty(_RowSetName) = False Then
                            ' For example, the name "A" is written as "$NOS:QQ==". Base64 keeps
                            ' line breaks and "|" in the name from breaking the format.
                            oBuilder.AppendLine(cRowSetNme & Convert.ToBase64String(New UTF8Encoding().GetBytes(_RowSetName)))
                        End If
                    Else
                        ' In the single-line form each element is followed by "|". For example:
                        ' "$BOS$|$NOS:QQ==|row1|row2|$EOS$".
                        oBuilder.Append(cRowSetStart & cSep)
                        If String.IsNullOrEmpty(_RowSetName) = False Then
                            oBuilder.Append(cRowSetNme & Convert.ToBase64String(New UTF8Encoding().GetBytes(_RowSetName)) & cSep)
                        End If
                    End If
                End If

                For Each oRow In _Collection
                    If WithLines = True Then
                        ' Each row serializes itself with the same extended and Base64 choices and
                        ' reports its failure through the shared HasError.
                        oBuilder.AppendLine(oRow.ToDataLine(UseExtended, IsBase64, HasError))
                    Else
                        oBuilder.Append(oRow.ToDataLine(UseExtended, IsBase64, HasError) & cSep)
                    End If
                    ' The first failing row stops the loop, and the rows after it are not written.
                    If HasError = True Then Exit For
                Next

                ' The footer is written only after a clean run. On error, the partly built text is
                ' discarded below anyway.
                If (UseExtended = True And HasError = False) Then
                    If WithLines = True Then
                        oBuilder.AppendLine(cRowSetEnd)
                    Else
                        oBuilder.Append(cRowSetEnd)
                    End If
                End If

                If HasError = False Then
                    Return oBuilder.ToString
                Else
                    ' An empty string also results from a non-extended, unnamed, empty set, so
                    ' only HasError tells failure apart from no data.
                    Return String.Empty
                End If
            Catch ex As Exception
                ' HasError is set here as well, so callers that pass a real variable see
                ' exceptions the same way as row failures.
                HasError = True
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Load rowset from a string collection
        ''' </summary>
        ''' <param name="Line">the string with CRLF</param>
        ''' <returns>success</returns>
        ''' <remarks>Named rowsets only</remarks>
        Public Function FromDataLine(ByVal Line As String) As Boolean
            ' Parsing uses the Base64 one-row-per-line mode, and errors are only visible through
            ' the Boolean result.
            Return FromDataLine(Line, Nothing)
        End Function

        ''' <summary>
        ''' Load rowset from a string collection
        ''' </summary>
        ''' <param name="DataLine">the string with CRLF</param>
        ''' <returns>success</returns>
        ''' <remarks>Named rowsets only</remarks>
        Public Function FromDataLine(ByVal DataLine As String, ByRef HasError As Boolean) As Boolean
            ' Base64 mode is the default, matching the default of ToDataLine.
            Return FromDataLine(DataLine, True, HasError)
        End Function

        ''' <summary>
        ''' Load rowset from a string collection
        ''' </summary>
        ''' <param name="DataLine">the string with CRLF</param>
        ''' <returns>success</returns>
        ''' <remarks>Named rowsets only</remarks>
        Public Function FromDataLine(ByVal DataLine As String, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As Boolean
            Try
                Dim sLine As String
                Dim oRow As KsDataRowExt1
                Dim oStrBld As StringBuilder
                Dim oReader As StringReader

                ' Replacing the separator lets the single-line "|" form and the multi-line form go
                ' through the same line reader.
                DataLine = DataLine.Replace(cSep, ControlChars.CrLf)
                oReader = New StringReader(DataLine)
                oStrBld = Nothing
                sLine = Nothing
                oRow = Nothing

                ' The set, including its name, is emptied before parsing, so a failed parse leaves
                ' it holding only the rows read before the error.
                ClearRowSet()

                Do
                    sLine = oReader.ReadLine
                    If Not (sLine Is Nothing) Then
                        Select Case True
                            ' The start token carries no data and is skipped. Text is accepted
                            ' even without it.
                            Case sLine.StartsWith(cRowSetStart)
                            Case sLine.StartsWith(cRowSetNme)
                                ' The rest of the line after the token is Base64 of UTF-8 bytes.
                                ' Invalid Base64 throws and ends in the catch with HasError True.
                                _RowSetName = New UTF8Encoding().GetString(Convert.FromBase64String(sLine.Substring(cRowSetNme.Length)))
                            Case sLine.StartsWith(cRowSetEnd)
                                ' Clearing sLine ends the loop, so anything after the end token is
                                ' ignored.
                                sLine = Nothing

                            Case Else
                                ' In Base64 mode every non-empty line is one complete row.
                                If IsBase64 = True Then
                                    If String.IsNullOrEmpty(sLine) = False Then
                                        oRow = New KsDataRowExt1
                                        oRow.FromDataLine(sLine, IsBase64, HasError)
                                        If HasError = False Then
                                            ' The result of AddRow is not checked, so a row with a
                                            ' duplicate key is dropped without setting HasError.
                                            AddRow(oRow)
                                        End If
                                    End If
                                Else
                                    ' In the plain form a row spans several lines, from a line
                                    ' starting with the row-start token to one starting with the
                                    ' row-end token. The lines are collected with their breaks and
                                    ' parsed as one block.
                                    Select Case True
                                        Case sLine.StartsWith(KsDataRowExt1.TokkenRowStart)
                                            oStrBld = New StringBuilder
                                            oStrBld.AppendLine(sLine)
                                        Case sLine.StartsWith(KsDataRowExt1.TokkenRowEnd)
                                            oStrBld.AppendLine(sLine)
                                            oRow = New KsDataRowExt1
                                            ' A failing row sets HasError, which ends the loop and
                                            ' makes the method return False.
                                            If oRow.FromDataLine(oStrBld.ToString, False, HasError) = True Then
                                                AddRow(oRow)
                                            End If
                                        Case Else
                                            ' Content lines must come after a row-start line.
                                            ' Otherwise the builder is still Nothing, and the
                                            ' resulting exception returns False with HasError
                                            ' True.
                                            oStrBld.AppendLine(sLine)
                                    End Select
                                End If
                        End Select
                    End If
                Loop Until sLine Is Nothing Or HasError = True

                ' The method succeeds if no row reported an error. Reaching the end of the text
                ' without an end token still counts as success.
                Return Not HasError
            Catch ex As Exception
                HasError = True
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns all data of this rowset in a file
        ''' </summary>
        ''' <returns>Data-file</returns>
        ''' <remarks></remarks>
        Public Function ToDataFile(ByVal FileName As String) As Boolean
            ' Files are written in extended form by default, so the start and end tokens are
            ' present.
            Return ToDataFile(FileName, True)
        End Function

        ''' <summary>
        ''' Returns all data of this rowset in a file with UTF8 or not
        ''' </summary>
        ''' <returns>Data-file</returns>
        ''' <remarks></remarks>
        Public Function ToDataFile(ByVal FilePathName As String, ByVal UseExtended As Boolean) As Boolean
            Dim oStream As FileStream = Nothing
            Dim oEncoder As StreamWriter = Nothing
            Dim oRow As KsDataRowExt1
            Dim bHasErr As Boolean = False

            Try
                Dim fInfo As New FileInfo(FilePathName)
                ' An existing file is truncated before anything is written, so a failure later on
                ' leaves a partial or empty file in place of the old one.
                If fInfo.Exists = True Then
                    oStream = New FileStream(FilePathName, FileMode.Truncate)
                Else
                    ' Missing parent folders are created. CreateNew throws if the file appears
                    ' between the check and the open, which is reported as False.
                    If fInfo.Directory.Exists = False Then
                        fInfo.Directory.Create()
                    End If
                    oStream = New FileStream(FilePathName, FileMode.CreateNew)
                End If

                fInfo = Nothing

                ' A UTF8Encoding built with the parameterless constructor writes no byte-order
                ' mark.
                oEncoder = New StreamWriter(oStream, New UTF8Encoding())

                ' A named set is always written in extended form so that the name line can be
                ' emitted.
                If UseExtended = False Then UseExtended = Not String.IsNullOrEmpty(_RowSetName)
                If UseExtended = True Then
                    oEncoder.WriteLine(cRowSetStart)
                    If String.IsNullOrEmpty(_RowSetName) = False Then
                        oEncoder.WriteLine(cRowSetNme & Convert.ToBase64String(New UTF8Encoding().GetBytes(_RowSetName)))
                    End If
                End If

                For Each oRow In _Collection
                    ' Rows are written in the plain multi-line token form, not Base64, because
                    ' FromDataFile only understands that form.
                    oEncoder.WriteLine(oRow.ToDataLine(UseExtended, False, bHasErr))
                    If bHasErr = True Then Exit For
                Next

                If (UseExtended = True And bHasErr = False) Then
                    oEncoder.WriteLine(cRowSetEnd)
                End If

                ' On a row error the loop stops and no footer is written, but the rows already
                ' written stay in the file.
                Return Not bHasErr
            Catch ex As Exception
                Return False
            Finally
                ' The writer is flushed and closed first so buffered text reaches the file. Each
                ' step has its own Try so that a failure cannot skip the steps after it.
                If oEncoder IsNot Nothing Then
                    Try
                        oEncoder.Flush()
                    Catch ex As Exception
                    Finally
                        Try
                            oEncoder.Close()
                        Catch ex As Exception
                        Finally
                            Try
                                oEncoder.Dispose()
                            Catch ex As Exception
                            Finally
                                oEncoder = Nothing
                            End Try
                        End Try
                    End Try
                End If
                If oStream IsNot Nothing Then
                    Try
                        ' Closing the writer already closed this stream, so CanWrite is then False
                        ' and the flush is skipped.
                        If oStream.CanWrite = True Then oStream.Flush()
                    Catch ex As Exception
                    Finally
                        Try
                            oStream.Close()
                        Catch ex As Exception
                        Finally
                            Try
                                oStream.Dispose()
                            Catch ex As Exception
                            Finally
                                oStream = Nothing
                            End Try
                        End Try
                    End Try
                End If
            End Try
        End Function

        ''' <summary>
        ''' Reads a file in the format written by ToDataFile, that is, the plain multi-line rows,
        ''' and returns True if every row parsed.
        ''' </summary>
        Public Function FromDataFile(ByVal FilePathName As String) As Boolean
            Dim oStream As FileStream = Nothing
            Dim oDecoder As StreamReader = Nothing
            Dim oRow As KsDataRowExt1
            Dim sLine As String
            Dim oBuilder As StringBuilder
            Dim bHasErr As Boolean
            Try

                bHasErr = False
                Dim fInfo As New FileInfo(FilePathName)
                ' A missing file returns False before ClearRowSet runs, so the current rows and
                ' name are kept in that case.
                If fInfo.Exists = True Then
                    ' Read-only access with FileShare.Read lets other readers open the file at the
                    ' same time but blocks writers while it is loaded.
                    oStream = New FileStream(FilePathName, FileMode.Open, FileAccess.Read, FileShare.Read)
                Else
                    Return False
                End If

                fInfo = Nothing

                oDecoder = New StreamReader(oStream, New UTF8Encoding())

                sLine = Nothing
                oRow = Nothing
                oBuilder = Nothing

                ' The set is cleared only once the file is open, so an open failure also keeps the
                ' old contents.
                ClearRowSet()

                Do
                    sLine = oDecoder.ReadLine
                    If Not (sLine Is Nothing) Then
                        Select Case True
                            ' Unlike FromDataStream, the start and end tokens are optional here,
                            ' and a file of bare row blocks also loads.
                            Case sLine.StartsWith(cRowSetStart)
                            Case sLine.StartsWith(cRowSetNme)
                                _RowSetName = New UTF8Encoding().GetString(Convert.FromBase64String(sLine.Substring(cRowSetNme.Length)))
                            Case sLine.StartsWith(cRowSetEnd)
                                sLine = Nothing

                            Case Else
                                Select Case True
                                    Case sLine.StartsWith(KsDataRowExt1.TokkenRowStart)
                                        oBuilder = New StringBuilder
                                        oBuilder.AppendLine(sLine)
                                    Case sLine.StartsWith(KsDataRowExt1.TokkenRowEnd)
                                        oBuilder.AppendLine(sLine)
                                        oRow = New KsDataRowExt1
                                        ' A row that fails to parse sets bHasErr, which stops
                                        ' reading, and the method returns False with the earlier
                                        ' rows kept.
                                        If oRow.FromDataLine(oBuilder.ToString, False, bHasErr) = True Then
                                            AddRow(oRow)
                                        End If
                                    Case Else
                                        ' A content line before any row-start line meets a builder
                                        ' of Nothing and ends in the catch as False.
                                        oBuilder.AppendLine(sLine)
                                End Select

                        End Select

                    End If

                Loop Until (sLine Is Nothing) Or (bHasErr = True)

                Return Not bHasErr
            Catch ex As Exception
                Return False
            Finally
                If oDecoder IsNot Nothing Then
                    Try
                        oDecoder.Close()
                    Catch ex As Exception
                    Finally
                        Try
                            oDecoder.Dispose()
                        Catch ex As Exception
                        Finally
                            oDecoder = Nothing
                        End Try
                    End Try
                End If
                If oStream IsNot Nothing Then
                    Try
                        oStream.Close()
                    Catch ex As Exception
                    Finally
                        Try
                            oStream.Dispose()
                        Catch ex As Exception
                        Finally
                            oStream = Nothing
                        End Try
                    End Try
                End If
            End Try
        End Function

        ''' <summary>
        ''' The stream is written in extended form by default, which FromDataStream requires because
        ''' it checks for both tokens.
        ''' </summary>
        Public Function ToDataStream(ByVal Strm As Stream) As Boolean
            Return ToDataStream(Strm, True)
        End Function

        Public Function ToDataStream(ByVal Strm As Stream, ByVal UseExtended As Boolean) As Boolean
            Dim oEncoder As StreamWriter = Nothing
            Dim oRow As KsDataRowExt1
            Dim bHasErr As Boolean = False

            Try
                bHasErr = False
                ' Nothing is written to a missing or read-only stream.
                If Strm Is Nothing Then Return False
                If Strm.CanWrite = False Then Return False
                ' The writer is never closed here, so the caller keeps ownership of the stream and
                ' it stays open after the call.
                oEncoder = New StreamWriter(Strm, New UTF8Encoding())

                If UseExtended = False Then UseExtended = Not String.IsNullOrEmpty(_RowSetName)
                If UseExtended = True Then
                    oEncoder.WriteLine(cRowSetStart)
                    If String.IsNullOrEmpty(_RowSetName) = False Then
                        oEncoder.WriteLine(cRowSetNme & Convert.ToBase64String(New UTF8Encoding().GetBytes(_RowSetName)))
                    End If
                End If

                For Each oRow In _Collection
                    oEncoder.WriteLine(oRow.ToDataLine(UseExtended, False, bHasErr))
                    If bHasErr = True Then Exit For
                Next

                If (UseExtended = True And bHasErr = False) Then
                    oEncoder.WriteLine(cRowSetEnd)
                End If
                ' The flush is required because the writer is not closed. Without it, buffered
                ' text would never reach the stream.
                oEncoder.Flush()

                Return Not bHasErr
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Reads one rowset from the current position of a stream, using plain multi-line rows. It
        ''' succeeds only if the start token, the end token and every row were read cleanly.
        ''' </summary>
        Public Function FromDataStream(ByVal Strm As Stream) As Boolean
            Try
                Dim oEncoder As UTF8Encoding
                Dim bHasErr As Boolean
                Dim sLine As String
                Dim oRow As KsDataRowExt1
                Dim oBuilder As StringBuilder
                Dim bFoundStart As Boolean
                Dim bFoundEnd As Boolean

                bHasErr = False
                If Strm Is Nothing Then Return False
                If Strm.CanRead = False Then Return False
                oEncoder = New UTF8Encoding()

                sLine = Nothing
                oRow = Nothing
                oBuilder = Nothing
                bFoundStart = False
                bFoundEnd = False

                ClearRowSet()

                Do
                    ' Lines are read byte by byte, not through a StreamReader, so nothing past the
                    ' end line is consumed. After "$EOS$" the stream is left at the next byte for
                    ' the caller.
                    sLine = ReadStreamLine(Strm, oEncoder)

                    If Not (sLine Is Nothing) Then
                        Select Case True
                            Case sLine.StartsWith(cRowSetStart)
                                ' This flag records that the text really is a rowset, and the
                                ' result below depends on it.
                                bFoundStart = True
                            Case sLine.StartsWith(cRowSetNme)
                                _RowSetName = New UTF8Encoding().GetString(Convert.FromBase64String(sLine.Substring(cRowSetNme.Length)))
                            Case sLine.StartsWith(cRowSetEnd)
                                ' Clearing sLine stops reading right after the end token.
                                bFoundEnd = True
                                sLine = Nothing

                            Case Else
                                Select Case True
                                    Case sLine.StartsWith(KsDataRowExt1.TokkenRowStart)
                                        oBuilder = New StringBuilder
                                        oBuilder.AppendLine(sLine)
                                    Case sLine.StartsWith(KsDataRowExt1.TokkenRowEnd)
                                        oBuilder.AppendLine(sLine)
                                        oRow = New KsDataRowExt1
                                        If oRow.FromDataLine(oBuilder.ToString, False, bHasErr) = True Then
                                            AddRow(oRow)
                                        End If
                                    Case Else
                                        oBuilder.AppendLine(sLine)
                                End Select

                        End Select

                    End If

                Loop Until (sLine Is Nothing) Or (bHasErr = True)

                ' For example, a stream that ends before "$EOS$" gives False, even if all the rows
                ' it held were added.
                Return (bHasErr = False And bFoundStart = True And bFoundEnd = True)

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Callers that scan mixed text can use these tokens to find where a rowset starts, is
        ''' named and ends.
        ''' </summary>
        Public Shared ReadOnly Property TokkenRowSetStart() As String
            Get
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

        ''' <summary>
        ''' Builds the same header lines as the extended writers, for callers that assemble rowset
        ''' text themselves. The header is "$BOS$" and, for a non-blank name, the "$NOS:" line, each
        ''' ended by CR/LF.
        ''' </summary>
        Public Shared Function CreateHeader(ByVal RowSetName As String) As String
            Try
                Dim sHead As String = "$BOS$" & vbCrLf

                ' The name is trimmed and Nothing becomes "", as in the RowSetName setter, so a
                ' blank name adds no name line.
                RowSetName = (String.Empty & RowSetName).Trim
                If String.IsNullOrEmpty(RowSetName) = False Then
                    sHead = sHead & cRowSetNme & Convert.ToBase64String(New UTF8Encoding().GetBytes(RowSetName)) & vbCrLf
                End If

                Return sHead
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Shared Function CreateFooter() As String
            Try
                ' Pairs with CreateHeader and gives the end token followed by CR/LF.
                Return "$EOS$" & vbCrLf
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Returns the bytes up to a line terminator, decoded with Enc. Returns Nothing at the end
        ''' of the data and "" for an empty line. Buffering raw bytes before decoding keeps
        ''' multi-byte UTF-8 characters whole, since the bytes 10 and 13 never occur inside them.
        ''' </summary>
        Private Function ReadStreamLine(ByVal Strm As Stream, ByVal Enc As Encoding) As String
            Dim oBuffer As MemoryStream = Nothing
            Try
                Dim sResult As String
                Dim nNext As Integer
                Dim nDist As Integer
                Dim bEors As Boolean

                oBuffer = New MemoryStream
                nNext = 0
                bEors = False

                Do
                    nNext = Strm.ReadByte()
                    Select Case nNext
                        ' A CR or LF is confirmed by looking at the next byte. Only a pair of
                        ' terminator bytes ends the line, so the writer's WriteLine must produce
                        ' CR/LF for lines to split.
                        Case 10, 13
                            nDist = Strm.ReadByte
                            Select Case nDist
                                ' Any two terminator bytes, for example CR LF, LF LF or CR CR,
                                ' count as one line end. Setting nNext to -1 stops the loop
                                ' without marking the end of the data.
                                Case 10, 13
                                    nNext = -1 ' after CRLF the content must be null
                                Case Else
                                    ' A lone CR or LF followed by other data is dropped, the
                                    ' peeked byte is pushed back and the line continues. Stepping
                                    ' back sets Position, so the stream must be seekable, or the
                                    ' catch returns Nothing.
                                    If nDist > 0 Then
                                        ' Back one byte
                                        Strm.Position -= 1
                                    Else
                                        ' A lone terminator at the very end, or one followed by a
                                        ' zero byte, flags the end of the data. The next read then
                                        ' returns -1, so the pending text is returned as Nothing,
                                        ' not as a line.
                                        bEors = True
                                    End If
                            End Select
                        ' Bytes with value 0 fall through every case and are skipped.
                        Case Is > 0
                            oBuffer.WriteByte(CType(nNext, Byte))
                        ' End of data without a closing terminator pair also yields Nothing, so a
                        ' final line lacking CR/LF is not returned.
                        Case Is < 0
                            bEors = True
                    End Select
                Loop Until nNext < 0

                ' Nothing means that no full line was read. The callers treat it as the end of the
                ' input.
                If bEors = True Then
                    Return Nothing
                Else
                    ' An empty buffer, from a terminator pair at the start, decodes to "", which
                    ' callers treat as an ordinary line.
                    sResult = Enc.GetString(oBuffer.ToArray)
                    Return sResult
                End If
            Catch ex As Exception
                Return Nothing
            Finally
                If oBuffer IsNot Nothing Then
                    Try
                        oBuffer.Close()
                    Catch ex As Exception
                    Finally
                        Try
                            oBuffer.Dispose()
                        Catch ex As Exception
                        Finally
                            oBuffer = Nothing
                        End Try
                    End Try
                End If
            End Try
        End Function

    End Class

End Namespace
