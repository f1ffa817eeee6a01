' Reads and writes a short per-table record: key:value lines between <TblShtInfo> and
' </TblShtInfo>. The record covers table name, type, ordinals, database name, a hash text, a file
' name and a row count. ToDataString builds the block and ToDataStream writes it. FromDataString
' and FromDataStream parse it back, skipping anything before the start marker and failing on any
' unknown line inside it. Errors are not thrown; they go to optional log delegates. SetTableFile
' turns the record into a FileInfo inside a given directory.
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace Data.SqlServer

   Public Class KsDbTableShortInfo

      ' *************************************************************
      ' Given through properties
      Private _TableName As String = String.Empty
      Private _TableType As String = String.Empty
      ''' <summary>
      ''' Ordinals start at -1, meaning unknown. The TableOrdinal setter turns negatives into -1,
      ''' but DbOrdinal stores any value.
      ''' </summary>
      Private _TableOrdinal As Integer = -1
      Private _DbOrdinal As Integer = -1
      Private _DbName As String = String.Empty
      Private _Hashcode As String = String.Empty
      Private _FileName As String = String.Empty
      ''' <summary>
      ''' The row count defaults to 0, and its setter clamps negatives to 0, not -1.
      ''' </summary>
      Private _RowCount As Long = 0
      Private _TableFile As FileInfo = Nothing

      ' *************************************************************
      ' Given through constructor
      Private _DlgtLog1 As KsDbAddToLogDelegate1 = Nothing
      ''' <summary>
      ''' Both delegates may stay Nothing, in which case logging does nothing and failures show only
      ''' as a False result.
      ''' </summary>
      Private _DlgtLog2 As KsDbAddToLogDelegate2 = Nothing

      ' *************************************************************
      ' Culture for number conversion
      Private _CI As CultureInfo = CultureInfo.InvariantCulture

      ' *************************************************************
      ' Datamarker
      Private Const cTknInfoStart As String = "<TableInfo>"
      ''' <summary>
      ''' The table-info markers are not part of this record. FromDataStream checks for
      ''' &lt;/TableInfo&gt; to detect that it has run into a table header instead of a short-info
      ''' block.
      ''' </summary>
      Private Const cTknInfoEnde As String = "</TableInfo>"
      Private Const cTknStart As String = "<TblShtInfo>"
      Private Const cTknEnde As String = "</TblShtInfo>"
      ''' <summary>
      ''' Keys are line prefixes that include the colon, and none is a prefix of another. The order
      ''' of the Select Case branches in the parsers therefore does not change the match.
      ''' </summary>
      Private Const cTknName As String = "TblName:"
      Private Const cTknType As String = "TblType:"
      Private Const cTknOrdn As String = "TblOrdn:"
      Private Const cTknDbNr As String = "DbOrdin:"
      Private Const cTknDbNm As String = "DbName:"
      Private Const cTknCode As String = "HashCode:"
      Private Const cTknFile As String = "FileName:"
      Private Const cTknCntr As String = "RowCount:"

      ''' <summary>
      ''' Appended to the table name when no explicit file name is set.
      ''' </summary>
      Public Const cDefaultFileExtension As String = ".tbl"

      Public Sub New()

      End Sub

      ''' <summary>
      ''' Message text goes to the first delegate and exceptions go to the second. Either can also
      ''' be set later through the write-only properties.
      ''' </summary>
      Public Sub New(ByVal Dlgt1 As KsDbAddToLogDelegate1, ByVal Dlgt2 As KsDbAddToLogDelegate2)

         _DlgtLog1 = Dlgt1
         _DlgtLog2 = Dlgt2

      End Sub

      Public WriteOnly Property LogDelegate1() As KsDbAddToLogDelegate1
         Set(ByVal value As KsDbAddToLogDelegate1)
            _DlgtLog1 = value
         End Set
      End Property

      Public WriteOnly Property LogDelegate2() As KsDbAddToLogDelegate2
         Set(ByVal value As KsDbAddToLogDelegate2)
            _DlgtLog2 = value
         End Set
      End Property

      ''' <summary>
      ''' Nothing falls back to the invariant culture. Numbers are written and parsed with this
      ''' culture, so a writer and a reader must use the same one.
      ''' </summary>
      Public WriteOnly Property Culture() As CultureInfo
         Set(ByVal value As CultureInfo)
            If value Is Nothing Then
               _CI = CultureInfo.InvariantCulture
            Else
               _CI = value
            End If
         End Set
      End Property

      Public Property TableName() As String
         Get
            Return _TableName
         End Get
         Set(ByVal value As String)
            _TableName = (String.Empty & value).Trim
         End Set
      End Property

      Public Property TableType() As String
         Get
            Return _TableType
         End Get
         Set(ByVal value As String)
            _TableType = (String.Empty & value).Trim
         End Set
      End Property

      Public Property TableOrdinal() As Integer
         Get
            Return _TableOrdinal
         End Get
         Set(ByVal value As Integer)
            If value < 0 Then value = -1
            _TableOrdinal = value
         End Set
      End Property

      Public Property DbOrdinal() As Integer
         Get
            Return _DbOrdinal
         End Get
         Set(ByVal value As Integer)
            _DbOrdinal = value
         End Set
      End Property

      Public Property DbName() As String
         Get
            Return _DbName
         End Get
         Set(ByVal value As String)
            _DbName = (String.Empty & value).Trim
         End Set
      End Property

      Public Property HashCode() As String
         Get
            Return _Hashcode
         End Get
         Set(ByVal value As String)
            _Hashcode = (String.Empty & value).Trim
         End Set
      End Property

      Public Property FileName() As String
         Get
            Return _FileName
         End Get
         Set(ByVal value As String)
            ' Unlike the other string setters, this one does not trim, so spaces in a file name
            ' are kept.
            _FileName = String.Empty & value
         End Set
      End Property

      Public Property RowCount() As Long
         Get
            Return _RowCount
         End Get
         Set(ByVal value As Long)
            ' Negative counts are stored as 0, so "RowCount:-3" is read as 0.
            If value < 0 Then value = 0
            _RowCount = value
         End Set
      End Property

      Public Property TableFile() As FileInfo
         Get
            Return _TableFile
         End Get
         Set(ByVal value As FileInfo)
            _TableFile = value
         End Set
      End Property

      ''' <summary>
      ''' Builds the block into Result and returns True. On an error, the exception is logged,
      ''' Result stays unchanged and the method returns False.
      ''' </summary>
      Public Function ToDataString(ByRef Result As String) As Boolean

         Dim SB As StringBuilder

         Try
            ToDataString = True

            ' Create result string
            SB = New StringBuilder
            SB.AppendLine(cTknStart)
            SB.AppendLine(cTknName & TableName)
            SB.AppendLine(cTknType & TableType)
            SB.AppendLine(cTknOrdn & TableOrdinal.ToString(_CI))
            SB.AppendLine(cTknDbNr & DbOrdinal.ToString(_CI))
            SB.AppendLine(cTknDbNm & DbName)
            SB.AppendLine(cTknCode & HashCode)
            SB.AppendLine(cTknFile & FileName)
            SB.AppendLine(cTknCntr & RowCount.ToString(_CI))
            ' The end marker gets no line break here. ToDataStream adds one through WriteLine.
            SB.Append(cTknEnde)

            ' push to result
            Result = SB.ToString()

         Catch ex As Exception
            AddToLog(ex)
            ToDataString = False
         End Try
      End Function

      ''' <summary>
      ''' Parses a block from text, ignoring lines until one equals the start marker exactly. It
      ''' returns True only when both markers were seen. Nothing as input makes the StringReader
      ''' constructor throw, which is logged and gives False.
      ''' </summary>
      Public Function FromDataString(ByVal Data As String) As Boolean

         Dim SR As StringReader
         Dim Line As String
         Dim FoundStart As Boolean
         Dim FoundEnde As Boolean

         Try
            FromDataString = True

            ' Create StringReader
            SR = New StringReader(Data)

            ' Loop through data
            Line = Nothing
            FoundStart = False
            FoundEnde = False
            ' The loop stops at the end marker or when the text runs out. Running out first leaves
            ' FoundEnde False and the result False.
            Do

               ' read from stream
               Line = SR.ReadLine

               ' If line is not nothing
               If Not Line Is Nothing Then

                  ' push to new part
                  If Not FoundStart Then
                     ' Lines before the start marker are skipped, so leading headers or blank
                     ' lines do no harm.
                     FoundStart = Line.Equals(cTknStart)

                     ' Collect datas
                  Else

                     Select Case True
                        Case Line.StartsWith(cTknCntr) : RowCount = Long.Parse(Line.Substring(cTknCntr.Length), _CI)

                        Case Line.StartsWith(cTknCode) : HashCode = Line.Substring(cTknCode.Length)

                        Case Line.StartsWith(cTknDbNr) : DbOrdinal = Integer.Parse(Line.Substring(cTknDbNr.Length), _CI)

                        Case Line.StartsWith(cTknDbNm) : DbName = Line.Substring(cTknDbNm.Length)

                        Case Line.StartsWith(cTknEnde) : FoundEnde = True

                        Case Line.StartsWith(cTknFile) : FileName = Line.Substring(cTknFile.Length)

                        Case Line.StartsWith(cTknName) : TableName = Line.Substring(cTknName.Length)

                        Case Line.StartsWith(cTknType) : TableType = Line.Substring(cTknType.Length)

                        Case Line.StartsWith(cTknOrdn) : TableOrdinal = Integer.Parse(Line.Substring(cTknOrdn.Length), _CI)

                        Case Line.StartsWith(cTknStart)
                           AddToLog(New ApplicationException("Tabellen-Kurzinfo: Unerwarteter Bezeichner (START)"))
                           Return False

                        ' Any other line inside the block fails the parse, including a blank line.
                        ' Properties set before that line keep their new values.
                        Case Else
                           AddToLog(New ApplicationException("Tabellen-Kurzinfo: Unbekannter Bezeichner (""" & Line & """)"))
                           Return False

                     End Select
                  End If
               End If
               ' Loop post/pre condition
            Loop Until (FoundEnde And FoundStart) Or Line Is Nothing

            ' Function result
            FromDataString = (FoundEnde And FoundStart)

         Catch ex As Exception
            AddToLog(ex)
            FromDataString = False
         End Try
      End Function

      ''' <summary>
      ''' Parses a block from a shared stream. LastLine receives every line read, so the caller
      ''' learns where parsing stopped. Reaching &lt;/TableInfo&gt; returns False without logging,
      ''' which tells the caller that no further short-info block follows.
      ''' </summary>
      Public Function FromDataStream(ByRef SR As StreamReader, ByRef LastLine As String) As Boolean

         Dim Line As String
         Dim FoundStart As Boolean
         Dim FoundEnde As Boolean

         Try
            FromDataStream = True

            ' Loop through data
            Line = Nothing
            FoundStart = False
            FoundEnde = False
            Do

               ' read from stream
               Line = SR.ReadLine

               ' set status
               LastLine = Line

               ' If line is not nothing
               If Not Line Is Nothing Then

                  ' push to new part
                  If Not FoundStart Then
                     ' Lines other than the start marker are skipped here unless they end a
                     ' table-info block.
                     FoundStart = Line.Equals(cTknStart)
                     ' this class do not read the 'table info'
                     If Line.Equals(cTknInfoEnde) Then Return False  ' Ends this class activity

                     ' Collect datas
                  Else

                     Select Case True
                        Case Line.StartsWith(cTknCntr) : RowCount = Long.Parse(Line.Substring(cTknCntr.Length), _CI)

                        Case Line.StartsWith(cTknCode) : HashCode = Line.Substring(cTknCode.Length)

                        Case Line.StartsWith(cTknDbNr) : DbOrdinal = Integer.Parse(Line.Substring(cTknDbNr.Length), _CI)

                        Case Line.StartsWith(cTknDbNm) : DbName = Line.Substring(cTknDbNm.Length)

                        Case Line.StartsWith(cTknEnde) : FoundEnde = True

                        Case Line.StartsWith(cTknFile) : FileName = Line.Substring(cTknFile.Length)

                        Case Line.StartsWith(cTknName) : TableName = Line.Substring(cTknName.Length)

                        Case Line.StartsWith(cTknType) : TableType = Line.Substring(cTknType.Length)

                        Case Line.StartsWith(cTknOrdn) : TableOrdinal = Integer.Parse(Line.Substring(cTknOrdn.Length), _CI)

                        Case Line.StartsWith(cTknStart)
                           AddToLog(New ApplicationException("Tabellen-Kurzinfo: Unerwarteter Bezeichner (START)"))
                           Return False

                        Case Line.StartsWith(cTknInfoEnde)
                           ' A table-info end marker inside an open block also stops parsing
                           ' silently. LastLine then holds that marker for the caller.
                           Return False

                        Case Else
                           AddToLog(New ApplicationException("Tabellen-Kurzinfo: Unbekannter Bezeichner (""" & Line & """)"))
                           Return False

                     End Select
                  End If
               End If
               ' Loop post/pre condition
            Loop Until (FoundEnde And FoundStart) Or Line Is Nothing

            ' Function result
            FromDataStream = (FoundEnde And FoundStart)

         Catch ex As Exception
            AddToLog(ex)
            FromDataStream = False
         End Try
      End Function

      Public Function ToDataStream(ByRef SW As StreamWriter) As Boolean

         Try
            ToDataStream = True

            ' Create data string
            Dim Data As String = String.Empty
            If ToDataString(Data) Then
               SW.WriteLine(Data)
            Else
               Return False
            End If

         Catch ex As Exception
            AddToLog(ex)
            ToDataStream = False
         End Try

      End Function

      ''' <summary>
      ''' Builds the default file name, so table Orders gives "Orders.tbl". An empty table name
      ''' gives an empty string.
      ''' </summary>
      Public Function GetTableDefName() As String

         Try
            If String.IsNullOrEmpty(_TableName) Then Return String.Empty

            Return _TableName & cDefaultFileExtension
         Catch ex As Exception
            Return String.Empty
         End Try

      End Function

      ''' <summary>
      ''' Sets TableFile inside DirInfo, preferring FileName and otherwise falling back to
      ''' GetTableDefName. If both are empty or DirInfo is Nothing, TableFile becomes Nothing and
      ''' the result is still True.
      ''' </summary>
      Public Function SetTableFile(ByVal DirInfo As DirectoryInfo) As Boolean

         Try
            SetTableFile = True
            If DirInfo Is Nothing Then
               _TableFile = Nothing
               Exit Function
            End If

            Dim FileName As String = _FileName
            If String.IsNullOrEmpty(FileName) Then
               FileName = GetTableDefName()
            End If

            If String.IsNullOrEmpty(FileName) Then
               _TableFile = Nothing
            Else
               ' The directory path and name are joined with the platform separator. A FileName
               ' that already holds a path part is appended as-is.
               _TableFile = New FileInfo(DirInfo.FullName & Path.DirectorySeparatorChar & FileName)
            End If

         Catch ex As Exception
            AddToLog(ex)
            SetTableFile = False
         End Try

      End Function

      ''' <summary>
      ''' Joins database and table name with a dot, so empty parts leave a bare dot.
      ''' </summary>
      Public Function GetLogInfoName() As String

         Return _DbName & "." & _TableName

      End Function

      ''' <summary>
      ''' String messages go to the first delegate and exceptions to the second overload's delegate.
      ''' Each does nothing when its delegate is unset.
      ''' </summary>
      Private Sub AddToLog(ByVal Message As String)

         If Not _DlgtLog1 Is Nothing Then _DlgtLog1.Invoke(Message)

      End Sub

      Private Sub AddToLog(ByVal Excpt As Exception)

         If Not _DlgtLog2 Is Nothing Then _DlgtLog2.Invoke(Excpt)

      End Sub

   End Class

End Namespace
