Imports ObleZa.Common.Server.Interface
Imports System.Text

Namespace Data


    ''' <summary>
    ''' Managed a groupd of rows.
    ''' </summary>
    Public Class KsDataRowSet

        Private Const cRowSetStart As String = "$BOS$"
        Private Const cRowSetEnd As String = "$EOS$"
        Private Const cRowSetNme As String = "$NOS:"

        Private Const cSep As String = "|"

        Private _Collection As New Collection
        Private _RowSetName As String = String.Empty

#Region " Constructors "

        ''' <summary>
        ''' DORowSet Constructor
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' DORowSet Constructor.
        ''' </summary>
        ''' <param name="Reader">IDataReader to build a new DORow from.</param>
        Public Sub New(ByRef Reader As SqlClient.SqlDataReader)
            ' The result of AddRow is dropped, so a failure leaves the set empty without notice.
            AddRow(Reader)
        End Sub

        ''' <summary>
        ''' DORowSet Constructor.
        ''' </summary>
        ''' <param name="Line">Data Line to build a new DORow from.</param>
        Public Sub New(ByVal Line As String)
            ' This parses in Base64 mode. The Boolean result is dropped, so check RowCount.
            Me.FromDataLine(Line, False)
        End Sub

        ''' <summary>
        ''' DORowSet Constructor.
        ''' </summary>
        ''' <param name="NameOfRowset">Declare name of Rowset</param>
        ''' <param name="Reader">IDataReader to build a new DORow from.</param>
        Public Sub New(ByVal NameOfRowset As String, ByRef Reader As SqlClient.SqlDataReader)
            Me.RowSetName = NameOfRowset
            AddRow(Reader)
        End Sub

        ''' <summary>
        ''' DORowSet Constructor.
        ''' </summary>
        ''' <param name="NameOfRowset">Declare name of Rowset</param>
        ''' <param name="Line">Data Line to build a new DORow from.</param>
        Public Sub New(ByVal NameOfRowset As String, ByVal Line As String)
            Me.FromDataLine(Line, False)
            If String.IsNullOrEmpty(_RowSetName) Then Me.RowSetName = NameOfRowset
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Get the counter of rows
        ''' </summary>
        Public ReadOnly Property RowCount() As Integer
            Get
                Return _Collection.Count
            End Get
        End Property

        Public Property RowSetName As String
            Get
                Return _RowSetName
            End Get

            Set(value As String)
                ' Nothing becomes empty and spaces are trimmed. A blank name means no $NOS: line
                ' is written.
                _RowSetName = (String.Empty & value).Trim
            End Set
        End Property

#End Region

        ''' <summary>
        ''' To clear de RowSet content.
        ''' </summary>
        Public Sub ClearRowSet()
            _Collection.Clear()
            _RowSetName = String.Empty
        End Sub

#Region " 4 x AddRow Methods "

        ''' <summary>
        ''' To add a new Data Row in the RowSet object
        ''' </summary>
        ''' <param name="Row">DataRow to add</param>
        Public Function AddRow(ByVal Row As KsDataRow) As Boolean
            Try
                ' The key is RowKey when set, else RowNumber as text when nonzero. With an empty
                ' RowKey and RowNumber 7 the key is "7"; with RowKey "A" and RowNumber 7 it is
                ' "A". A keyed row whose key already exists returns False and is not added.
                ' Collection keys ignore case, so a RowKey "7" collides with RowNumber 7. Rows
                ' with neither a key nor a number are never checked for duplicates.
                If Not String.IsNullOrEmpty(Row.RowKey) Or CBool(Row.RowNumber) Then
                    'Key Row
                    Dim xKey As String = String.Empty
                    If CBool(Row.RowNumber) Then
                        Dim xNb As Integer = Row.RowNumber
                        xKey = xNb.ToString
                    End If
                    If Not String.IsNullOrEmpty(Row.RowKey) Then
                        xKey = Row.RowKey
                    End If

                    If _Collection.Contains(xKey) = False Then
                        _Collection.Add(Row, xKey)
                        Return True
                    Else
                        Return False
                    End If
                Else
                    'Not a Key Row
                    _Collection.Add(Row)
                    Return True
                End If
            Catch ex As Exception
                ' A Nothing Row throws on RowKey and ends here as False.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Auto Value in the RowSet object
        ''' </summary>
        ''' <param name="DataLine">String to add in the RowSet</param>
        Public Function AddRow(ByVal DataLine As String) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.FromDataLine(DataLine) = True Then
                    Return AddRow(xDR)
                Else
                    Return False
                End If

            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Auto Value in the RowSet object
        ''' </summary>
        ''' <param name="Nbr">New key value to add in the RowSet</param>
        ''' <param name="DataLine">String to add in the RowSet</param>
        Public Function AddRow(ByVal Nbr As Integer, ByVal DataLine As String) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.FromDataLine(DataLine) = True Then
                    ' RowKey and RowNumber are set after parsing, so these arguments decide the
                    ' collection key. Key wins over Nbr when both are set, and Nbr 0 counts as no
                    ' number.
                    xDR.RowNumber = Nbr
                    Return AddRow(xDR)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Key Value in the RowSet object
        ''' </summary>
        ''' <param name="Key">New key value to add in the RowSet</param>
        ''' <param name="DataLine">String to add in the RowSet</param>
        Public Function AddRow(ByVal Key As String, ByVal DataLine As String) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.FromDataLine(DataLine) = True Then
                    xDR.RowKey = Key
                    Return AddRow(xDR)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Key and Auto Value in the RowSet object
        ''' </summary>
        ''' <param name="Key">New key value to add in the RowSet</param>
        ''' <param name="Nbr">New key value to add in the RowSet</param>
        ''' <param name="DataLine">String to add in the RowSet</param>
        Public Function AddRow(ByVal Key As String, ByVal Nbr As Integer, ByVal DataLine As String) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.FromDataLine(DataLine) = True Then
                    ' Both values are set, but AddRow keys the row by Key unless Key is empty.
                    xDR.RowKey = Key
                    xDR.RowNumber = Nbr
                    Return AddRow(xDR)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Auto Value in the RowSet object
        ''' </summary>
        ''' <param name="DataReader">Data Record that is using to add a new Data Row in the RowSet object</param>
        Public Function AddRow(ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.AddField(DataReader) = True Then
                    Return AddRow(xDR)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Auto Value in the RowSet object
        ''' </summary>
        ''' <param name="Nbr">New key value to add in the RowSet</param>
        ''' <param name="DataReader">Data Record that is using to add a new Data Row in the RowSet object</param>
        Public Function AddRow(ByVal Nbr As Integer, ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.AddField(DataReader) = True Then
                    xDR.RowNumber = Nbr
                    Return AddRow(xDR)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Key Value in the RowSet object
        ''' </summary>
        ''' <param name="Key">New key value to add in the RowSet</param>
        ''' <param name="DataReader">Data Record that is using to add a new Data Row in the RowSet object</param>
        Public Function AddRow(ByVal Key As String, ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.AddField(DataReader) = True Then
                    xDR.RowKey = Key
                    Return AddRow(xDR)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' To add a new Key and Auto Value in the RowSet object
        ''' </summary>
        ''' <param name="Key">New key value to add in the RowSet</param>
        ''' <param name="Nbr">New key value to add in the RowSet</param>
        ''' <param name="DataReader">Data Record that is used to add a new Data Row in the RowSet object</param>
        Public Function AddRow(ByVal Key As String, ByVal Nbr As Integer, ByRef DataReader As SqlClient.SqlDataReader) As Boolean
            Try
                Dim xDR As New KsDataRow
                If xDR.AddField(DataReader) = True Then
                    xDR.RowKey = Key
                    xDR.RowNumber = Nbr
                    Return AddRow(xDR)
                Else
                    Return False
                End If
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region " 1 x RemoveField "

        ''' <summary>
        ''' To remove a Key or Number Row from the Row Set
        ''' </summary>
        ''' <returns>True the remove is completed or False on error found.</returns>
        Public Function RemoveField(ByVal Index As Integer) As Boolean
            Try
                ' Removes by 1-based position, not by key. An out-of-range index returns False.
                _Collection.Remove(Index)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region " 1 x Row "

        ''' <summary>
        ''' Get a KsDataRow from its index.
        ''' </summary>
        ''' <value>Index of the KsDataRow</value>
        ''' <returns>KsDataRow, Nothing if not found.</returns>
        Default Public ReadOnly Property Row(ByVal Index As Integer) As KsDataRow
            Get
                Try
                    ' This is a 1-based position. Integer arguments, and smaller integer types
                    ' that widen to Integer, resolve to this overload, so Row(7) is the seventh
                    ' row, not the row keyed "7". A number reaches the key lookup only when passed
                    ' as Object.
                    Return _Collection.Item(Index)
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary>
        ''' Get a KsDataRow from a Key value.
        ''' </summary>
        ''' <value>Key or Counter Value of a DataRow</value>
        ''' <returns>KsDataRow, Nothing if not found.</returns>
        Default Public ReadOnly Property Row(ByVal NbrKey As Object) As KsDataRow
            Get
                Try
                    Dim xNb As Integer = 0
                    Dim xKey As String = String.Empty
                    ' Only String and integer types up to Int32 are accepted. Long, UInt32 and any
                    ' other type return Nothing.
                    Select Case True
                        Case TypeOf (NbrKey) Is String
                            xKey = NbrKey
                        Case TypeOf (NbrKey) Is Byte
                            xNb = CType(NbrKey, Byte)
                        Case TypeOf (NbrKey) Is SByte
                            xNb = CType(NbrKey, SByte)
                        Case TypeOf (NbrKey) Is Int16
                            xNb = CType(NbrKey, Int16)
                        Case TypeOf (NbrKey) Is UInt16
                            xNb = CType(NbrKey, UInt16)
                        Case TypeOf (NbrKey) Is Int32
                            xNb = CType(NbrKey, Int32)
                        Case Else
                            Return Nothing
                    End Select

                    If String.IsNullOrEmpty(xKey) Then
                        ' Zero means no number. An empty string also reaches here with zero, so
                        ' both return Nothing.
                        If xNb Then
                            ' The key is tried first, then RowNumber is scanned, which finds
                            ' numbered rows stored under their RowKey instead.
                            If _Collection.Contains(xNb.ToString) Then
                                Return _Collection.Item(xNb.ToString)
                            Else
                                Dim xDR As KsDataRow = Nothing
                                Dim xItem As KsDataRow
                                For Each xItem In _Collection
                                    If xItem.RowNumber = xNb Then
                                        xDR = xItem
                                        Exit For
                                    End If
                                Next
                                Return xDR
                            End If
                        Else
                            Return Nothing
                        End If
                    Else
                        ' A missing key throws, and the Catch returns Nothing.
                        Return (_Collection.Item(xKey))
                    End If
                Catch ex As Exception
                    Return Nothing
                End Try
            End Get
        End Property

#End Region

#Region " 4 x ToDataLine "

        ''' <summary>
        '''     Generate a Data Line.
        ''' </summary>
        ''' <remarks>
        '''     The line is terminated by VbCrLf.
        ''' </remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean) As String
            Return Me.ToDataLine(WithLines, False, HasError:=False)
        End Function

        ''' <summary>
        '''     Generate a Data Line.
        ''' </summary>
        ''' <remarks>
        '''     Pass tTrue to create a datarow with the Obleza Extended Format.<br />
        '''     $BOS$<br />
        '''     $NOS:name<br />
        '''     row1<br />
        '''     row2<br />
        '''     $EOS$<br />
        ''' </remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean, ByVal UseExtended As Boolean) As String
            Return Me.ToDataLine(WithLines, UseExtended, HasError:=False)
        End Function

        ''' <summary>
        '''     Generate a Data Line.
        ''' </summary>
        ''' <remarks>
        '''     The Line is encoded with UTF8.<br />
        '''     Pass true to WithLines for a VbCrLf line sperator or False for a | (pipe) line sperator.<br />
        '''     Pass true to UseExtended to create a datarow with the Obleza Extended Format.<br />
        ''' </remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean, ByVal UseExtended As Boolean, ByRef HasError As Boolean) As String
            ' Defaults to Base64 rows, the form FromDataLine(Line) reads back.
            Return Me.ToDataLine(WithLines, UseExtended, IsBase64:=True, HasError:=HasError)
        End Function

        ''' <summary>
        '''     Generate a Data Line.
        ''' </summary>
        ''' <remarks>
        '''     The Line is encoded with UTF8.<br />
        '''     Pass true to WithLines for a VbCrLf line sperator or False for a | (pipe) line sperator.
        ''' </remarks>
        Public Function ToDataLine(ByVal WithLines As Boolean, ByVal UseExtended As Boolean, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As String
            Try
                Dim xSB As New System.Text.StringBuilder
                ' A named set is always written in extended form, since the name travels only in
                ' the $NOS: line.
                If UseExtended = False Then
                    UseExtended = Not String.IsNullOrEmpty(_RowSetName)
                End If
                If UseExtended = True Then
                    If WithLines = True Then
                        xSB.AppendLine(cRowSetStart)
                        If Not String.IsNullOrEmpty(_RowSetName) Then
                            ' The name is stored as Base64 of its UTF-8 bytes, so it cannot
                            ' contain | or a line break; for example "A" becomes "$NOS:QQ==".
                            xSB.AppendLine(cRowSetNme & System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(_RowSetName)))
                        End If
                    Else
                        ' Pipe form, for example "$BOS$|$NOS:QQ==|row1|row2|$EOS$". Each row is
                        ' followed by |.
                        xSB.Append(cRowSetStart & cSep)
                        If Not String.IsNullOrEmpty(_RowSetName) Then
                            xSB.Append(cRowSetNme & System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(_RowSetName)) & cSep)
                        End If
                    End If
                End If

                For Each xRow As KsDataRow In _Collection
                    If WithLines = True Then
                        xSB.AppendLine(xRow.ToDataLine(UseExtended, IsBase64, HasError))
                    Else
                        xSB.Append(xRow.ToDataLine(UseExtended, IsBase64, HasError) & cSep)
                    End If

                    ' Stops at the first failing row. Any error returns an empty string, never
                    ' partial text.
                    If HasError = True Then
                        Exit For
                    End If
                Next

                If UseExtended = True And HasError = False Then
                    If WithLines = True Then
                        xSB.AppendLine(cRowSetEnd)
                    Else
                        xSB.Append(cRowSetEnd)
                    End If
                End If

                If HasError = False Then
                    Return xSB.ToString
                Else
                    Return ""
                End If
            Catch ex As Exception
                HasError = True
                Return ""
            End Try
        End Function

#End Region

#Region " 2 x FromDataLine "

        ''' <summary>
        ''' Reconstruct DataRowSet from a Data Line.
        ''' </summary>
        ''' <param name="Line">String object that contains encoded UTF8 value</param>
        ''' <returns>False on error found</returns>
        ''' <remarks>The Line is encoded with UTF8</remarks>
        Public Function FromDataLine(ByVal Line As String) As Boolean
            ' Passing False as HasError selects the two-argument overload, which parses in Base64
            ' mode, the form the default ToDataLine writes.
            Return Me.FromDataLine(Line, False)
        End Function

        ''' <summary>
        ''' Reconstruct DataRowSet from a Data Line.
        ''' </summary>
        ''' <param name="DataLine">String object that contains encoded UTF8 value</param>
        ''' <param name="HasError">True on error found, else false</param>
        ''' <returns>False on error found</returns>
        ''' <remarks>The Line is encoded with UTF8</remarks>
        Public Function FromDataLine(ByVal DataLine As String, ByRef HasError As Boolean) As Boolean
            Return Me.FromDataLine(DataLine, True, HasError)
        End Function

        ''' <summary>
        ''' Reconstruct DataRowSet from a Data Line.
        ''' </summary>
        ''' <param name="DataLine">String object that contains encoded UTF8 value</param>
        ''' <param name="IsBase64">True data line done with the Base64 encoder.</param>
        ''' <param name="HasError">True on error found, else false</param>
        ''' <returns>False on error found</returns>
        ''' <remarks>The Line is in encoded UTF8 data</remarks>
        Public Function FromDataLine(ByVal DataLine As String, ByVal IsBase64 As Boolean, ByRef HasError As Boolean) As Boolean
            Try

                ' Turns the pipe form into the line form so one parser handles both. A literal |
                ' inside row text is split here as well.
                DataLine = DataLine.Replace(cSep, vbCrLf)
                Dim xL As String = Nothing
                Dim xRow As KsDataRow = Nothing
                Dim x As New IO.StringReader(DataLine)
                Dim xBufferRow As System.Text.StringBuilder = Nothing

                ' This also empties the name, so afterwards the name comes only from a $NOS: line
                ' in the input.
                ClearRowSet()

                Do
                    xL = x.ReadLine
                    If Not xL Is Nothing Then
                        Select Case True
                            ' Select Case True takes the first branch whose test is True. The
                            ' rowset tokens must be tested before the IsBase64 branch, or header
                            ' lines would be parsed as rows.
                            Case Is = xL.StartsWith(cRowSetStart)
                            Case Is = xL.StartsWith(cRowSetNme)
                                _RowSetName = New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(xL.Substring(cRowSetNme.Length)))
                            Case Is = xL.StartsWith(cRowSetEnd)
                                ' Setting xL to Nothing ends the loop, so anything after $EOS$ is
                                ' ignored.
                                xL = Nothing
                            ' In Base64 mode each non-empty line is one whole row.
                            Case Is = IsBase64
                                If Not String.IsNullOrEmpty(xL) Then
                                    xRow = New KsDataRow
                                    ' A failed row sets HasError, which ends the loop; rows added
                                    ' before it stay in the set.
                                    xRow.FromDataLine(xL, IsBase64, HasError)
                                    If HasError = False Then
                                        ' The result of AddRow is ignored, so a row whose key is
                                        ' already present is dropped silently.
                                        AddRow(xRow)
                                    End If
                                End If
                            ' Without Base64, a row is the block from a row-start token line to a
                            ' row-end token line, both included.
                            Case Is = xL.StartsWith(KsDataRow.TokkenRowStart)
                                xBufferRow = New System.Text.StringBuilder
                                xBufferRow.AppendLine(xL)
                            Case Is = xL.StartsWith(KsDataRow.TokkenRowEnd)
                                xBufferRow.AppendLine(xL)
                                Dim xR As New KsDataRow
                                If xR.FromDataLine(xBufferRow.ToString, False, HasError) = True Then
                                    AddRow(xR)
                                End If
                            Case Else
                                ' A content line before the first row-start token meets a Nothing
                                ' buffer, and the exception returns False.
                                xBufferRow.AppendLine(xL)
                        End Select
                    End If
                Loop Until xL Is Nothing Or HasError = True

                Return Not HasError

            Catch ex As Exception
                HasError = True
                Return False
            End Try
        End Function

#End Region

#Region " 2 x ToDataFile "

        ''' <summary>
        ''' Save RowSet to Data File
        ''' </summary>
        ''' <param name="FileName">Document FileName</param>
        ''' <returns>True if no error</returns>
        ''' <remarks>The document is in UTF8 encoded data.</remarks>
        Public Function ToDataFile(ByVal FileName As String) As Boolean
            Return Me.ToDataFile(FileName, True)
        End Function

        ''' <summary>
        ''' Save RowSet to Data File
        ''' </summary>
        ''' <param name="FilePathName">Document FileName</param>
        ''' <param name="UseExtended">If True the document use the Extended format.</param>
        ''' <returns>True if no error</returns>
        ''' <remarks>The document is in UTF8 encoded data.</remarks>
        Public Function ToDataFile(ByVal FilePathName As String, ByVal UseExtended As Boolean) As Boolean
            Dim xFs As IO.FileStream = Nothing
            Dim xSw As IO.StreamWriter = Nothing
            Try
                Dim xHE As Boolean = False
                Dim xFI As New IO.FileInfo(FilePathName)
                ' An existing file is truncated before writing, so an error after this point
                ' leaves it empty or partly written.
                If xFI.Exists = True Then
                    xFs = New IO.FileStream(FilePathName, IO.FileMode.Truncate)
                Else
                    If xFI.Directory.Exists = False Then
                        xFI.Directory.Create()
                    End If
                    ' CreateNew throws if the file has appeared since the check, and the Catch
                    ' then returns False.
                    xFs = New IO.FileStream(FilePathName, IO.FileMode.CreateNew)
                End If
                xFI = Nothing

                xSw = New IO.StreamWriter(xFs, New UTF8Encoding)

                If UseExtended = False Then
                    UseExtended = Not String.IsNullOrEmpty(_RowSetName)
                End If
                If UseExtended = True Then
                    xSw.WriteLine(cRowSetStart)
                    If Not String.IsNullOrEmpty(_RowSetName) Then
                        xSw.WriteLine(cRowSetNme & System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(_RowSetName)))
                    End If
                End If

                For Each xI As KsDataRow In _Collection
                    ' Rows are written with IsBase64 False as multi-line blocks, the only row form
                    ' FromDataFile and FromDataStream read.
                    xSw.WriteLine(xI.ToDataLine(UseExtended, False, xHE))
                    If xHE = True Then
                        Exit For
                    End If
                Next

                If UseExtended = True And xHE = False Then
                    xSw.WriteLine(cRowSetEnd)
                End If

                Return (xHE = False)

            Catch ex As Exception
                Return False
            Finally
                ' Closing the writer also closes xFs. Each cleanup step has its own Try, so a
                ' failure in one still lets the stream be released.
                If xSw IsNot Nothing Then
                    Try
                        xSw.Flush()
                    Catch ex1 As Exception

                    End Try
                    Try
                        xSw.Close()
                    Catch ex2 As Exception

                    End Try
                    Try
                        xSw.Dispose()
                    Catch ex4 As Exception

                    End Try
                    xSw = Nothing
                End If
                If xFs IsNot Nothing Then
                    Try
                        ' xFs is already closed by the writer here, so CanWrite is False and Flush
                        ' is skipped.
                        If xFs.CanWrite Then
                            xFs.Flush()
                        End If
                    Catch ex1 As Exception

                    End Try
                    Try
                        xFs.Close()
                    Catch ex2 As Exception

                    End Try
                    Try
                        xFs.Dispose()
                    Catch ex4 As Exception

                    End Try
                    xFs = Nothing
                End If
            End Try
        End Function

#End Region

#Region " 1 x FromDataFile "

        ''' <summary>
        ''' Get RowSet from Data File.
        ''' </summary>
        ''' <param name="FilePathName">Document FileName</param>
        ''' <returns>True if no error</returns>
        Public Function FromDataFile(ByVal FilePathName As String) As Boolean
            Dim xFs As IO.FileStream = Nothing
            Dim xSr As IO.StreamReader = Nothing
            Try
                Dim xHE As Boolean = False
                Dim xFI As New IO.FileInfo(FilePathName)
                ' A missing file returns False and leaves the current rows and name untouched.
                If xFI.Exists = True Then
                    xFs = New IO.FileStream(FilePathName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.Read)
                Else
                    Return False
                End If
                xFI = Nothing

                xSr = New IO.StreamReader(xFs, New UTF8Encoding)
                Dim xL As String = Nothing
                Dim xRow As KsDataRow = Nothing
                Dim xSB As System.Text.StringBuilder = Nothing
                ' The set is cleared only once the file is open.
                ClearRowSet()

                Do
                    xL = xSr.ReadLine
                    If Not xL Is Nothing Then
                        Select Case True
                            Case Is = xL.StartsWith(cRowSetStart)
                            Case Is = xL.StartsWith(cRowSetNme)
                                _RowSetName = New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(xL.Substring(cRowSetNme.Length)))
                            Case Is = xL.StartsWith(cRowSetEnd)
                                xL = Nothing
                            Case Is = xL.StartsWith(KsDataRow.TokkenRowStart)
                                xSB = New System.Text.StringBuilder
                                xSB.AppendLine(xL)
                            Case Is = xL.StartsWith(KsDataRow.TokkenRowEnd)
                                xSB.AppendLine(xL)
                                Dim xR As New KsDataRow
                                If xR.FromDataLine(xSB.ToString, False, xHE) = True Then
                                    AddRow(xR)
                                End If
                            Case Else
                                xSB.AppendLine(xL)
                        End Select
                    End If
                Loop Until xL Is Nothing Or xHE = True

                ' Unlike FromDataStream, missing $BOS$ or $EOS$ lines are accepted here.
                Return (xHE = False)

            Catch ex As Exception
                Return False
            Finally
                If xSr IsNot Nothing Then
                    Try
                        xSr.Close()
                    Catch ex1 As Exception

                    End Try
                    Try
                        xSr.Dispose()
                    Catch ex4 As Exception

                    End Try
                    xSr = Nothing
                End If
                If xFs IsNot Nothing Then
                    Try
                        xFs.Close()
                    Catch ex1 As Exception

                    End Try
                    Try
                        xFs.Dispose()
                    Catch ex4 As Exception

                    End Try
                    xFs = Nothing
                End If
            End Try
        End Function

#End Region

#Region " 2 x ToDataStream "

        ''' <summary>
        ''' Save RowSet to a Data Stream
        ''' </summary>
        ''' <param name="Strm">Data Stream must be writable</param>
        Public Function ToDataStream(ByVal Strm As IO.Stream) As Boolean
            Return Me.ToDataStream(Strm, True)
        End Function

        ''' <summary>
        ''' Save RowSet to a Data Stream
        ''' </summary>
        Public Function ToDataStream(ByVal Strm As IO.Stream, ByVal UseExtended As Boolean) As Boolean
            Dim xSw As IO.StreamWriter = Nothing
            Try
                Dim xHE As Boolean = False

                If Strm Is Nothing Then
                    Return False
                End If

                If Not Strm.CanWrite Then
                    Return False
                End If

                xSw = New IO.StreamWriter(Strm, New UTF8Encoding)

                If UseExtended = False Then
                    UseExtended = Not String.IsNullOrEmpty(_RowSetName)
                End If
                If UseExtended = True Then
                    xSw.WriteLine(cRowSetStart)
                    If Not String.IsNullOrEmpty(_RowSetName) Then
                        xSw.WriteLine(cRowSetNme & System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(_RowSetName)))
                    End If
                End If

                For Each xI As KsDataRow In _Collection
                    xSw.WriteLine(xI.ToDataLine(UseExtended, False, xHE))
                    If xHE = True Then
                        Exit For
                    End If
                Next

                If UseExtended = True And xHE = False Then
                    xSw.WriteLine(cRowSetEnd)
                End If

                ' The writer is flushed but never closed, so Strm stays open and remains the
                ' caller's. Without Flush the buffered text would not reach Strm.
                xSw.Flush()

                Return (xHE = False)

            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region " 1 x FromDataStream "

        ''' <summary>
        ''' Get a Key Row from a Data Stream.
        ''' </summary>
        ''' <param name="Strm">Data Stream must be readable.</param>
        Public Function FromDataStream(ByVal Strm As IO.Stream) As Boolean
            Try
                Dim xHE As Boolean = False

                If Strm Is Nothing Then
                    Return False
                End If

                If Not Strm.CanRead Then
                    Return False
                End If

                Dim xEncoding As New UTF8Encoding
                Dim xL As String = Nothing
                Dim xRow As KsDataRow = Nothing
                Dim xSB As System.Text.StringBuilder = Nothing
                Dim xST As Boolean = False
                Dim xED As Boolean = False

                ClearRowSet()

                Do
                    ' Reading byte by byte leaves the stream positioned just after the $EOS$ line,
                    ' so data that follows the rowset stays unread for the caller. A StreamReader
                    ' would read ahead into its own buffer.
                    xL = ReadStreamLine(Strm, xEncoding)
                    If Not xL Is Nothing Then
                        Select Case True
                            Case Is = xL.StartsWith(cRowSetStart)
                                xST = True
                            Case Is = xL.StartsWith(cRowSetNme)
                                _RowSetName = New System.Text.UTF8Encoding().GetString(System.Convert.FromBase64String(xL.Substring(cRowSetNme.Length)))
                            Case Is = xL.StartsWith(cRowSetEnd)
                                xED = True
                                xL = Nothing
                            Case Is = xL.StartsWith(KsDataRow.TokkenRowStart)
                                xSB = New System.Text.StringBuilder
                                xSB.AppendLine(xL)
                            Case Is = xL.StartsWith(KsDataRow.TokkenRowEnd)
                                xSB.AppendLine(xL)
                                Dim xR As New KsDataRow
                                If xR.FromDataLine(xSB.ToString, False, xHE) = True Then
                                    AddRow(xR)
                                End If
                            ' A content line before the first row-start token meets a Nothing xSB,
                            ' and the exception returns False.
                            Case Else
                                xSB.AppendLine(xL)
                        End Select
                    End If
                Loop Until xL Is Nothing Or xHE = True

                ' Returns False unless both $BOS$ and $EOS$ were seen. ToDataStream with
                ' UseExtended False and no name writes neither token, so its output is rejected
                ' here. Rows parsed before a failure stay in the set.
                Return ((xHE = False) And xST And xED)

            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

#Region " Shared "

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
        ''' Builds the same header as the line form of ToDataLine, so the text can be assembled
        ''' piece by piece. $BOS$ is written even when the name is blank, and the name is trimmed as
        ''' RowSetName does.
        ''' </summary>
        Public Shared Function CreateHeader(ByVal RowSetName As String) As String
            Try
                Dim xRW As String = cRowSetStart & vbCrLf
                RowSetName = (String.Empty & RowSetName).Trim
                If Not String.IsNullOrEmpty(RowSetName) Then
                    xRW &= cRowSetNme & System.Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(RowSetName)) & vbCrLf
                End If
                Return xRW
            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        ''' <summary>
        ''' Matches the $EOS$ line ToDataLine writes, including the trailing CRLF.
        ''' </summary>
        Public Shared Function CreateFooter() As String
            Try
                Return cRowSetEnd & vbCrLf
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

#End Region

#Region "    Private Function "

        ''' <summary>
        ''' Read data on a stream until it read CrLf.
        ''' </summary>
        ''' <param name="Strm">Stream must be readable</param>
        ''' <param name="Enc">Encoding data in stream to determiner</param>
        ''' <returns>Nothing if no more data, an empty or a string value that can be empty</returns>
        Private Function ReadStreamLine(ByVal Strm As IO.Stream, ByVal Enc As System.Text.Encoding) As String
            Dim xMs As IO.MemoryStream = Nothing
            Try
                xMs = New IO.MemoryStream
                Dim xB As Integer = 0
                Dim xNeg As Boolean = False
                Dim xBn As Integer = 0
                ' A line ends only at two consecutive CR/LF bytes (CRLF, LFCR, CRCR or LFLF). A
                ' lone CR or LF is dropped, and the bytes after it join the same line.
                Do
                    xB = Strm.ReadByte
                    Select Case xB
                        Case 13, 10 '// CR, LF
                            xBn = Strm.ReadByte
                            Select Case xBn
                                Case 13, 10 '// CR, LF
                                    xB = -1
                                Case Else
                                    If xBn > 0 Then
                                        ' The peeked byte is pushed back through Position, so the
                                        ' stream must be seekable. On a non-seekable stream the
                                        ' setter throws and the method returns Nothing, which ends
                                        ' the caller's loop.
                                        Strm.Position -= 1
                                    Else
                                        ' A terminator followed by end of stream or a NUL byte
                                        ' marks the line as unreadable, so the line comes back as
                                        ' Nothing.
                                        xNeg = True
                                    End If
                            End Select
                        Case Else
                            ' NUL bytes are skipped, and -1 is end of stream.
                            If xB > 0 Then
                                xMs.WriteByte(CByte(xB))
                            Else
                                If xB < 0 Then
                                    xNeg = True
                                End If
                            End If
                    End Select
                Loop Until xB < 0
                ' End of stream before a terminator pair returns Nothing, so a last line without
                ' CRLF is lost. WriteLine in ToDataStream always ends its lines with CRLF.
                If xNeg = True Then
                    Return Nothing
                Else
                    ' Bytes are gathered first and decoded once, so a multi-byte UTF-8 character
                    ' is never split. Its bytes are all above 127, so they never match CR, LF or
                    ' NUL.
                    Return Enc.GetString(xMs.ToArray)
                End If
            Catch ex As Exception
                Return Nothing
            Finally
                If xMs IsNot Nothing Then
                    Try
                        xMs.Close()
                    Catch ex1 As Exception

                    End Try
                    Try
                        xMs.Dispose()
                    Catch ex4 As Exception

                    End Try
                    xMs = Nothing
                End If
            End Try
        End Function

#End Region

    End Class


End Namespace
