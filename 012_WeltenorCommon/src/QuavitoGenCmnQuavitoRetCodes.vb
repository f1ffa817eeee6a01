' Holds a table of return-code messages keyed by numeric code and fills it from a
' language-specific text file under the application's Resources folder. LoadDataFile picks and
' reads the file, and DecodeDataString parses its <msg> blocks into QuavitoCommonRetCode entries
' stored under the code's string form. GetRetCode later looks entries up by code and returns
' MyClone of the stored item, or an empty QuavitoCommonRetCode for an unknown code. Loads and
' lookups share one lock, and every load empties the table first, so a failed load leaves it
' empty.
Imports System.IO
Imports System.Text
Imports System.Runtime.CompilerServices

Public Class QuavitoGenCmnQuavitoRetCodes

    ''' <summary>
    ''' Base name without language suffix or extension; only the three-argument LoadDataFile uses
    ''' it, as the fallback when no DataFile is given.
    ''' </summary>
    Private Const cFILENAME As String = "Resources\QuavitoRetMsg"

    ''' <summary>
    ''' Lock taken by both LoadDataFile variants and both GetRetCode variants, so a lookup waits
    ''' while a reload clears and refills _RetCodeColl.
    ''' </summary>
    Private _objThrd As New Object
    ''' <summary>
    ''' VB Collection keyed by RetID.ToString; a later block with the same code replaces the earlier
    ''' entry.
    ''' </summary>
    Private _RetCodeColl As New Collection

    ''' <summary>
    ''' File last chosen for loading; each LoadDataFile call overwrites it before checking that the
    ''' file exists.
    ''' </summary>
    Private _FileName As String = System.AppDomain.CurrentDomain.BaseDirectory & "Resources\QuavitoRetMsg_de.txt"

    Public Sub New()
        Call InitBaseData()
    End Sub

    Public Sub New(ByVal CountryID As String)

        ' InitBaseData returns True in every case here, so this constructor always tries the load;
        ' the Boolean result is dropped, so a missing file only shows as empty lookups.
        If InitBaseData() = True Then
            Call LoadDataFile(CountryID)
        End If

    End Sub

    Public Sub Reset()
        _RetCodeColl.Clear()
    End Sub

    Public Function LoadDataFile(ByVal CountryID As String) As Boolean
        Return LoadDataFile(CountryID, New UTF8Encoding)
    End Function

    ''' <summary>
    ''' Resolves the file for CountryID, falling back to the _de file, then reads it through a
    ''' StreamReader with its default decoding when Enc is Nothing, or as raw bytes decoded with Enc
    ''' otherwise. Returns False when the file is missing, unreadable or fails to parse.
    ''' </summary>
    Public Function LoadDataFile(ByVal CountryID As String, _
       ByVal Enc As System.Text.Encoding) As Boolean

        SyncLock _objThrd

            LoadDataFile = True
            ' Clearing before the file is resolved means every outcome, failure included, starts
            ' from an empty table instead of merging with the old one.
            Call Reset()

            Dim FS As FileStream = Nothing
            Dim FIo As FileInfo = Nothing
            Dim SR As StreamReader = Nothing

            ' Prefixing String.Empty turns Nothing into "", so a null or blank CountryID picks
            ' the default file. Example: "en" gives ...\Resources\QuavitoRetMsg_en.txt, and
            ' the _de file is used if that one does not exist.
            If (String.Empty & CountryID).Trim.Length > 0 Then
                _FileName = System.AppDomain.CurrentDomain.BaseDirectory & "Resources\QuavitoRetMsg_" & CountryID & ".txt"
                Dim xFio As New FileInfo(_FileName)
                If xFio.Exists = False Then
                    ' no language file for this country available
                    ' set the defautl file
                    _FileName = System.AppDomain.CurrentDomain.BaseDirectory & "Resources\QuavitoRetMsg_de.txt"
                End If
            Else
                _FileName = System.AppDomain.CurrentDomain.BaseDirectory & "Resources\QuavitoRetMsg_de.txt"
            End If

            Try
                FIo = New FileInfo(_FileName)
                If FIo.Exists = False Then
                    LoadDataFile = False
                Else
                    If Enc Is Nothing Then
                        FS = New FileStream(_FileName, FileMode.Open)
                        SR = New StreamReader(FS)
                        LoadDataFile = DecodeDataString(SR.ReadToEnd)
                    Else
                        FS = New FileStream(_FileName, FileMode.Open)
                        ' Buffer sized to the whole file; an empty file gives a zero-length array
                        ' (upper bound -1), which decodes to an empty string, loads no entries and
                        ' still returns True.
                        Dim bytData(CInt(FS.Length) - 1) As Byte
                        FS.Read(bytData, 0, bytData.Length)
                        LoadDataFile = DecodeDataString(Enc.GetString(bytData))
                    End If
                End If
            Catch ex As Exception
                LoadDataFile = False
            Finally
                FIo = Nothing
                If SR IsNot Nothing Then
                    SR.Close()
                    SR.Dispose()
                End If
                If FS IsNot Nothing Then
                    FS.Close()
                    FS.Dispose()
                End If
            End Try

        End SyncLock

        Return LoadDataFile

    End Function

    ''' <summary>
    ''' Takes an explicit file. With a CountryID the suffix goes before the extension: DataFile
    ''' Data\Msgs.txt with CountryID fr gives Data\Msgs_fr.txt, and a blank DataFile falls back to
    ''' the Resources base name. There is no fallback to the _de file: a missing language file
    ''' returns False at once, with the table already cleared. With both arguments blank, _FileName
    ''' keeps whatever the previous load set.
    ''' </summary>
    Public Function LoadDataFile(ByVal DataFile As String, _
                                 ByVal CountryID As String, _
                                 ByVal Enc As System.Text.Encoding) As Boolean

        SyncLock _objThrd

            LoadDataFile = True
            Call Reset()

            Dim FS As FileStream = Nothing
            Dim FIo As FileInfo = Nothing
            Dim SR As StreamReader = Nothing

            If (String.Empty & DataFile).Trim.Length > 0 Then
                _FileName = DataFile
            End If

            If (String.Empty & CountryID).Trim.Length > 0 Then
                If (String.Empty & DataFile).Trim.Length = 0 Then DataFile = System.AppDomain.CurrentDomain.BaseDirectory & cFILENAME & ".txt"
                _FileName = System.IO.Path.GetDirectoryName(DataFile) & "\" & _
                            System.IO.Path.GetFileNameWithoutExtension(DataFile) & "_" & _
                            CountryID & ".txt"

                Dim xFio As New FileInfo(_FileName)
                If xFio.Exists = False Then
                    ' no language file for this country available
                    Return False
                End If
            End If

            Try
                FIo = New FileInfo(_FileName)
                If FIo.Exists = False Then
                    LoadDataFile = False
                Else
                    If Enc Is Nothing Then
                        FS = New FileStream(_FileName, FileMode.Open)
                        SR = New StreamReader(FS)
                        LoadDataFile = DecodeDataString(SR.ReadToEnd)
                    Else
                        FS = New FileStream(_FileName, FileMode.Open)
                        Dim bytData(CInt(FS.Length) - 1) As Byte
                        FS.Read(bytData, 0, bytData.Length)
                        LoadDataFile = DecodeDataString(Enc.GetString(bytData))
                    End If
                End If
            Catch ex As Exception
                LoadDataFile = False
            Finally
                FIo = Nothing
                If SR IsNot Nothing Then
                    SR.Close()
                    SR.Dispose()
                End If
                If FS IsNot Nothing Then
                    FS.Close()
                    FS.Dispose()
                End If
            End Try

        End SyncLock

        Return LoadDataFile

    End Function

    ''' <summary>
    ''' The attribute locks on the instance, and the SyncLock on _objThrd also serialises the lookup
    ''' against LoadDataFile, which takes only _objThrd. An unknown code makes Collection.Item
    ''' throw, and the Catch turns that into a new, empty QuavitoCommonRetCode.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function GetRetCode(ByVal RetCode As Integer) As QuavitoCommonRetCode

        SyncLock _objThrd
            Try
                GetRetCode = DirectCast(_RetCodeColl.Item(RetCode.ToString), QuavitoCommonRetCode).MyClone()
            Catch ex As Exception
                GetRetCode = New QuavitoCommonRetCode
            End Try
        End SyncLock

    End Function

    ''' <summary>
    ''' Same lookup; when Params is given, SetParams is applied to the returned item, and a Nothing
    ''' from MyClone also yields an empty item.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Function GetRetCode(ByVal RetCode As Integer, ByVal Params() As String) As QuavitoCommonRetCode

        SyncLock _objThrd
            Try
                Dim xRc As QuavitoCommonRetCode = DirectCast(_RetCodeColl.Item(RetCode.ToString), QuavitoCommonRetCode).MyClone()
                If xRc IsNot Nothing Then
                    If Params IsNot Nothing Then xRc.SetParams(Params)
                    GetRetCode = xRc
                Else
                    GetRetCode = New QuavitoCommonRetCode
                End If
            Catch ex As Exception
                GetRetCode = New QuavitoCommonRetCode
            End Try
        End SyncLock

    End Function

#Region "QuavitoDexItemClass - basic methods for the support as a member of a DexDataCollection"

    Public ReadOnly Property ItemDexDataType() As String
        Get
            Return "GwERROR"
        End Get
    End Property

#End Region

    Private Function InitBaseData() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Parses line by line with a state machine in ActSt. Lines whose trimmed form starts with '
    ''' are skipped, and lines outside a &lt;msg&gt; ... &lt;/msg&gt; pair are ignored because state
    ''' 0 has no Case. Inside a block the order is: code, text, failure flag, MsgBoxStyle number,
    ''' user info, detail lines; a blank line in the text-to-user-info states jumps straight to the
    ''' detail lines, leaving later fields at their defaults.
    ''' </summary>
    Private Function DecodeDataString(ByVal Data As String) As Boolean

        DecodeDataString = True

        Dim Enc As System.Text.Encoding = New UTF8Encoding

        Dim FS As MemoryStream = Nothing
        Dim SR As StreamReader = Nothing

        Try
            Dim ActSt As Integer = 0
            Dim RetID As Integer = 0
            Dim RetTxt As String = String.Empty
            Dim RetDetail As String = String.Empty

            Dim IsFailure As Boolean = False
            Dim WDType As MsgBoxStyle = MsgBoxStyle.OkOnly
            Dim UsrInfo As String = String.Empty

            ' The text goes back into UTF-8 bytes only so a StreamReader can split it with
            ' ReadLine on CR, LF or CRLF.
            FS = New MemoryStream(Enc.GetBytes(Data))
            SR = New StreamReader(FS)

            Dim xStr As String = Nothing
            Do
                xStr = SR.ReadLine()
                If xStr IsNot Nothing Then
                    With xStr
                        If Not .Trim.StartsWith("'") Then
                            If .Trim.ToLower.Equals("<msg>") Then
                                ActSt = 1
                            ElseIf .Trim.ToLower.Equals("</msg>") Then
                                ActSt = 0
                                ' Removing first lets a duplicate code overwrite instead of making
                                ' Add throw on the existing key.
                                If _RetCodeColl.Contains(RetID.ToString) Then _RetCodeColl.Remove(RetID.ToString)

                                ' Each detail line gets CRLF appended, so only the final one is
                                ' stripped and inner line breaks stay.
                                If RetDetail.EndsWith(vbCrLf) Then
                                    RetDetail = RetDetail.Substring(0, RetDetail.Length - 2)
                                End If

                                ' Example: <msg>, 1001, Disk full, 1, 16, see log, an empty line,
                                ' Check space, </msg> stores code 1001 with IsFailure True,
                                ' MsgBoxStyle 16 (Critical), user info see log and detail Check
                                ' space. A block with no code line keeps RetID 0 and is stored
                                ' under the key 0.
                                _RetCodeColl.Add(New QuavitoCommonRetCode(RetID, RetTxt, RetDetail, IsFailure, UsrInfo, WDType), RetID.ToString)
                                ' reset Values
                                RetID = 0
                                RetTxt = String.Empty
                                RetDetail = String.Empty
                                IsFailure = False
                                WDType = MsgBoxStyle.OkOnly
                                UsrInfo = String.Empty
                            Else
                                Select Case ActSt
                                    Case 1  ' RetCode holen
                                        If .Trim.Length > 0 Then
                                            ' A non-numeric code line stores the block under -1,
                                            ' so a later such block replaces an earlier one.
                                            If Integer.TryParse(xStr, RetID) = False Then
                                                RetID = -1
                                            End If
                                            ActSt = 3
                                        Else
                                            ActSt = 3
                                        End If

                                    Case 2

                                    Case 3  ' RetTxt holen
                                        If .Trim.Length > 0 Then
                                            RetTxt = .Trim
                                            ActSt = 4
                                        Else
                                            ActSt = 7
                                        End If

                                    Case 4  ' IsFailure holen
                                        If .Trim.Length > 0 Then
                                            ' Only the exact text 1 counts as failure; 0, true or
                                            ' yes all give False.
                                            IsFailure = .Trim.Equals("1")
                                            ActSt = 5
                                        Else
                                            ActSt = 7
                                        End If

                                    Case 5  ' MsgBoxStyle holen
                                        If .Trim.Length > 0 Then
                                            Try
                                                ' CInt accepts numeric text such as 16; text it
                                                ' cannot convert leaves OkOnly. Numbers are not
                                                ' checked against the enum members.
                                                WDType = CType(CInt(.Trim), MsgBoxStyle)
                                            Catch ex As Exception
                                                WDType = MsgBoxStyle.OkOnly
                                            End Try
                                            ActSt = 6
                                        Else
                                            ActSt = 7
                                        End If

                                    ' This state does not advance on a non-blank line, so with
                                    ' several user-info lines the last one wins; only a blank line
                                    ' moves on to the details.
                                    Case 6  ' UserInfo holen
                                        If .Trim.Length > 0 Then
                                            UsrInfo = .Trim
                                        Else
                                            ActSt = 7
                                        End If

                                    Case 7  ' RetDetail holen
                                        ' Every line up to </msg> is appended untrimmed, blank
                                        ' ones included.
                                        RetDetail &= xStr & vbCrLf

                                End Select
                            End If
                        End If
                    End With
                End If
            Loop Until xStr Is Nothing
        Catch ex As Exception
            ' Entries added before the exception stay in the collection; only the return value
            ' reports the failure.
            DecodeDataString = False
        Finally
            If SR IsNot Nothing Then
                SR.Close()
                SR.Dispose()
            End If
            If FS IsNot Nothing Then
                FS.Close()
                FS.Dispose()
            End If
        End Try

    End Function

End Class
