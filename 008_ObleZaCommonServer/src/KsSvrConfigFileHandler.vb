' Loads a line-based settings file of the form type=key=value into an in-memory dictionary keyed
' by upper-cased name, and also reads or writes the same file as raw bytes. ReadData opens the
' path held in FilePathName, clears the dictionary and passes every line to DecodeLine, which
' stores each value as a Date, String, Integer or Boolean. The Get*Entry methods then read from
' that shared dictionary. MakeLine builds lines in the same format that DecodeLine accepts.
' FilePathName must be set, through the constructor or the property, before any read or write.
Option Strict On
Imports System.IO
Imports System.Globalization
Imports System.Runtime.CompilerServices


Public Class KsSvrConfigFileHandler
    Private Const SEPCHAR As String = "="
    Private _FileNamePath As String
    ''' <summary>
    ''' Holds the parsed values keyed by upper-cased name. It is filled only by ReadData through
    ''' DecodeLine.
    ''' </summary>
    Private _DictVals As New Dictionary(Of String, Object)

    Public Sub New()

    End Sub

    Public Sub New(xFileNamePath As String)
        FilePathName = xFileNamePath
    End Sub


    ''' <summary>
    ''' get the File path and name
    ''' </summary>
    ''' <value>the file path and name to set</value>
    ''' <returns>the current file path and name</returns>
    Public Property FilePathName As String
        Get
            Return _FileNamePath
        End Get
        Set(value As String)
            ' Prefixing String.Empty turns Nothing into an empty string, so Trim cannot throw and
            ' the path is never Nothing.
            _FileNamePath = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' read all data to the Memory
    ''' </summary>
    ''' <returns>gives true back on success and false on failed</returns>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Function ReadData() As Boolean
        Dim _ret As Boolean

        Try
            _ret = True
            Dim _fi As FileInfo = Nothing
            Dim _fstr As FileStream = Nothing
            Dim _strRead As StreamReader = Nothing
            Try
                _fi = New FileInfo(_FileNamePath)

                If _fi.Exists Then

                    _fstr = New FileStream(_FileNamePath, FileMode.Open, FileAccess.Read)
                    _strRead = New StreamReader(_fstr)
                    Dim _line As String = Nothing
                    ' The dictionary is cleared only after the file is found and opened. A missing
                    ' file keeps the previous values, while an error part-way through leaves only
                    ' the lines read so far.
                    _DictVals.Clear()
                    Do
                        _line = _strRead.ReadLine
                        ' The final Nothing returned at end of file is also passed in. DecodeLine
                        ' treats it as an empty line.
                        DecodeLine(_line)
                    Loop Until _line Is Nothing
                Else
                    _ret = False
                End If
            Catch ex As Exception
                _ret = False
            Finally
                If _strRead IsNot Nothing Then
                    _strRead.Close()
                    _strRead.Dispose()
                End If
                If _fstr IsNot Nothing Then
                    _fstr.Close()
                    _fstr.Dispose()
                End If
            End Try
        Catch ex As Exception
            _ret = False
        End Try
        Return _ret
    End Function


    ''' <summary>
    ''' Returns the live dictionary rather than a copy, so changes made by callers are seen by the
    ''' getters.
    ''' </summary>
    Public ReadOnly Property Settings As Dictionary(Of String, Object)
        Get
            Return _DictVals
        End Get
    End Property

    Public Function GetBoolEntry(Name As String) As Boolean
        Dim _ret As Boolean
        Try
            ' The name is upper-cased to match how DecodeLine stores keys. A missing key returns
            ' False, and a Nothing name throws and also returns False.
            If _DictVals.ContainsKey(Name.ToUpper) Then
                _ret = CBool(_DictVals(Name.ToUpper))
            End If
        Catch ex As Exception
            _ret = False
        End Try
        Return _ret
    End Function

    Public Function GetDateEntry(Name As String) As Date
        Dim _ret As Date
        Try
            If _DictVals.ContainsKey(Name.ToUpper) Then
                _ret = CDate(_DictVals(Name.ToUpper))
            End If
        Catch ex As Exception
            ' A missing key returns Date's default value, but a value that cannot be converted
            ' returns 1/1/1900 instead.
            _ret = #1/1/1900#
        End Try
        Return _ret
    End Function

    Public Function GetStringEntry(Name As String) As String
        Dim _ret As String
        Try
            If _DictVals.ContainsKey(Name.ToUpper) Then
                _ret = CStr(_DictVals(Name.ToUpper))
            Else
                _ret = String.Empty
            End If
        Catch ex As Exception
            _ret = String.Empty
        End Try
        Return _ret
    End Function

    Public Function GetInt32Entry(Name As String) As Integer
        Dim _ret As Integer
        Try
            If _DictVals.ContainsKey(Name.ToUpper) Then
                _ret = CInt(_DictVals(Name.ToUpper))
            End If
        Catch ex As Exception
            _ret = 0
        End Try
        Return _ret
    End Function

    Public Function ReadFileBin(ByRef IsOk As Boolean) As Byte()
        Dim ret() As Byte
        Try
            IsOk = True
            ret = New Byte() {}
            Dim _fi As FileInfo = Nothing
            Dim fstIn As FileStream = Nothing
            Try
                _fi = New FileInfo(_FileNamePath)

                If _fi.Exists Then

                    ' FileShare.Read lets other readers open the file at the same time. A failure
                    ' returns an empty array, so callers must check IsOk to tell a failure apart
                    ' from an empty file.
                    fstIn = New FileStream(_FileNamePath, FileMode.Open, FileAccess.Read, FileShare.Read)
                    Dim mstTemp As New MemoryStream
                    Dim abyBuffer(2047) As Byte
                    Dim nCurrent As Integer = 0
                    Do
                        nCurrent = fstIn.Read(abyBuffer, 0, abyBuffer.Length)
                        mstTemp.Write(abyBuffer, 0, nCurrent)
                    Loop While nCurrent >= abyBuffer.Length
                    ret = mstTemp.ToArray
                    mstTemp.Close()
                Else
                    IsOk = False
                    ret = New Byte() {}
                End If
            Catch ex As Exception
                IsOk = False
                ret = New Byte() {}
            Finally
                If fstIn IsNot Nothing Then
                    fstIn.Close()
                    fstIn.Dispose()
                End If
            End Try
        Catch ex As Exception
            IsOk = False
            ret = New Byte() {}
        End Try
        Return ret
    End Function

    Public Function WriteFileBin(Data() As Byte) As Boolean
        Return WriteFileBin(New MemoryStream(Data))
    End Function

    Public Function WriteFileBin(MS As MemoryStream) As Boolean
        Dim _ret As Boolean
        Try
            _ret = True
            Dim _fi As FileInfo = Nothing
            Dim fstOut As FileStream = Nothing
            Try
                _fi = New FileInfo(_FileNamePath)

                If _fi.Exists Then
                    ' An existing file is truncated and a missing one is created, so the file ends
                    ' up holding exactly the stream's bytes.
                    fstOut = New FileStream(_FileNamePath, FileMode.Truncate)
                Else
                    fstOut = New FileStream(_FileNamePath, FileMode.Create)
                End If

                Dim abyBuffer(2047) As Byte
                Dim nCurrent As Integer = 0
                ' Rewinding makes the whole stream get written, whatever its earlier position. For
                ' example, 5000 bytes are read as 2048, 2048 and 904, and the loop stops after the
                ' third read.
                MS.Position = 0
                Do
                    nCurrent = MS.Read(abyBuffer, 0, abyBuffer.Length)
                    fstOut.Write(abyBuffer, 0, nCurrent)
                Loop While nCurrent >= abyBuffer.Length
                fstOut.Flush()
                ' The caller's stream is closed only on success. If an exception occurs, it stays
                ' open.
                MS.Close()
            Catch ex As Exception
                _ret = False
            Finally
                If fstOut IsNot Nothing Then
                    fstOut.Close()
                    fstOut.Dispose()
                End If
            End Try
        Catch ex As Exception
            _ret = False
        End Try
        Return _ret
    End Function

    Private Sub DecodeLine(Line As String)
        If (String.Empty & Line).Trim.Length > 0 Then
            ' A line starting with an apostrophe is a comment. Otherwise, any text from the first
            ' apostrophe onward is cut off.
            If Not Line.StartsWith("'") Then
                Dim _idx As Integer = Line.IndexOf("'")
                If _idx > 0 Then
                    Line = Line.Substring(0, _idx)
                End If
                ' For example, "I = Port = 8080 ' note" becomes "I = Port = 8080 " and splits into
                ' "I ", " Port " and " 8080 ". That stores key PORT with Integer 8080. Only the
                ' first three fields are used.
                Dim _aryP() As String = Line.Split(SEPCHAR.ToCharArray)

                ' Too few fields, or a key that is already present, throws here and is swallowed.
                ' The line is skipped, so the first occurrence of a key wins.
                Try
                    Select Case _aryP(0).Trim.ToUpper
                        Case "D" 'DateTime
                            Dim _dt As DateTime
                            ' Dates are parsed with German culture rules, so day.month.year order
                            ' is expected. An unparsable date or integer is silently skipped.
                            If DateTime.TryParse(_aryP(2).Trim, CultureInfo.CreateSpecificCulture("de-DE"), DateTimeStyles.None, _dt) Then
                                _DictVals.Add(_aryP(1).Trim.ToUpper, _dt)
                            End If
                        Case "S" 'String
                            _DictVals.Add(_aryP(1).Trim.ToUpper, _aryP(2).Trim)

                        Case "I" 'Integer
                            Dim _i As Integer = 0
                            If Int32.TryParse(_aryP(2).Trim, _i) Then
                                _DictVals.Add(_aryP(1).Trim.ToUpper, _i)
                            End If
                        Case "B" 'Boolean 
                            ' Only the exact text "1" gives True. Any other value, such as "true",
                            ' stores False.
                            _DictVals.Add(_aryP(1).Trim.ToUpper, _aryP(2).Trim.Equals("1"))
                    End Select
                Catch ex As Exception

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Produces the inverse of DecodeLine. German culture formats dates, and booleans become "1" or
    ''' "0". The key is trimmed but not upper-cased, and any unsupported type yields an empty
    ''' string.
    ''' </summary>
    Private Function MakeLine(Key As String, Obj As Object) As String
        Dim _bisDateTime As Boolean = TypeOf (Obj) Is DateTime
        Dim _bisString As Boolean = TypeOf (Obj) Is String
        Dim _bisInteger As Boolean = TypeOf (Obj) Is Integer
        Dim _bisBoolean As Boolean = TypeOf (Obj) Is Boolean

        If _bisDateTime = True Then
            Return "D=" & Key.Trim & SEPCHAR & CDate(Obj).ToString(CultureInfo.CreateSpecificCulture("de-DE"))
        ElseIf _bisString = True Then
            Return "S=" & Key.Trim & SEPCHAR & CStr(Obj)
        ElseIf _bisInteger = True Then
            Return "I=" & Key.Trim & SEPCHAR & CInt(Obj).ToString
        ElseIf _bisBoolean = True Then
            If CBool(Obj) = True Then
                Return "B=" & Key.Trim & SEPCHAR & "1"
            Else
                Return "B=" & Key.Trim & SEPCHAR & "0"
            End If
        Else
            Return String.Empty
        End If
    End Function
End Class
