' Holds where an assembly lives (assembly name, file name, directory and two search flags) and
' saves that description to a file, either as text or as binary. The text form has one "Key:value"
' line per setting. The binary form is a length prefix, a type tag, the flag word and three UTF-8
' strings. Write and Read pick the file from Name plus the .KICDT or .KICDB extension. Values
' loaded either way pass through the property setters, so trimming and the rebuilt full path apply
' to them too.
Imports ObleZa.Common20.BinData
Imports ObleZa.Common20.Data

Namespace Misc
Public Class KsInstCreatorDataFile
    Inherits KsInstCreatorData
    Implements IKsBinSerial
    Implements IKsSerialString

#Region "Constantes, private Member"
    ''' <summary>
    ''' Type tag written right after the length prefix. FromBytes rejects any record whose tag
    ''' differs and leaves the fields as they were.
    ''' </summary>
    Private Const cBinSerType As Integer = &H80000300

    ''' <summary>
    ''' Separate bits within _Flags. The default value 3 switches both searches on.
    ''' </summary>
    Private Const cFlgSrchParent As Integer = 1
    Private Const cFlgSrchSubs As Integer = 2

    ''' <summary>
    ''' A file path is _BaseDir &amp; Name &amp; extension. Example: base "cfg" and Name "Plugin"
    ''' give cfg\Plugin.KICDT on Windows.
    ''' </summary>
    Public Const cFleExtNmeT As String = ".KICDT"
    Public Const cFleExtNmeB As String = ".KICDB"

    Private _TxtHdl As New KsBinConvertHelper
    Private _FlgHdl As New KsStdInstHelper

    Private _FleHdl As New FileHandling.FileHelp

    Protected _BaseDir As String = String.Empty
    Private _AsmName As String = String.Empty
    Private _FileName As String = String.Empty
    Private _DirName As String = String.Empty

    Private _Flags As Integer = cFlgSrchParent Or cFlgSrchSubs
#End Region

#Region "Constructors"
    Public Sub New(ByVal xBaseDir As String, ByVal xName As String)
        MyBase.New()

        _BaseDir = (String.Empty & xBaseDir).Trim

        If Not String.IsNullOrEmpty(_BaseDir) AndAlso Not _BaseDir.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
            _BaseDir &= System.IO.Path.DirectorySeparatorChar
        End If

        Name = xName

        Try
            ' The inherited file info points at the base directory plus Name with no extension. An
            ' invalid or empty path makes FileInfo throw and leaves it Nothing.
            _FI = New System.IO.FileInfo(_BaseDir & Name)
        Catch ex As Exception
            _FI = Nothing
        End Try
    End Sub
#End Region

#Region "Properties"
    Public Overrides Property AssemblyName() As String
        Get
            Return _AsmName
        End Get
        Set(ByVal value As String)
            value = (String.Empty & value).Trim
            _AsmName = value
        End Set
    End Property

    ''' <summary>
    ''' Setting an unchanged trimmed value does nothing. Otherwise the full path becomes
    ''' DirectoryName &amp; value and the inherited file info is rebuilt, or set to Nothing if the
    ''' path is invalid.
    ''' </summary>
    Public Overrides Property FileName() As String
        Get
            Return _FileName
        End Get
        Set(ByVal value As String)
            value = (String.Empty & value).Trim

            If value = _FileName Then Exit Property

            _FileName = value

            If (DirectoryName & value) = _FullFileName Then Exit Property

            _FullFileName = DirectoryName & value

            Try
                _FI = New System.IO.FileInfo(_FullFileName)
            Catch ex As Exception
                _FI = Nothing
            End Try
        End Set
    End Property

    ''' <summary>
    ''' A trailing separator is added unless the value is empty. Example: "bin" becomes "bin\", and
    ''' with FileName "a.dll" the full path is "bin\a.dll". An empty directory leaves just the file
    ''' name.
    ''' </summary>
    Public Overrides Property DirectoryName() As String
        Get
            Return _DirName
        End Get
        Set(ByVal value As String)
            value = (String.Empty & value).Trim

            If Not String.IsNullOrEmpty(value) AndAlso Not value.EndsWith(System.IO.Path.DirectorySeparatorChar) Then
                value &= System.IO.Path.DirectorySeparatorChar
            End If

            _DirName = value

            If (value & FileName) = _FullFileName Then Exit Property

            _FullFileName = value & FileName

            Try
                _FI = New System.IO.FileInfo(_FullFileName)
            Catch ex As Exception
                _FI = Nothing
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Stored as a bit in _Flags through _FlgHdl, so it travels in the binary record inside the
    ''' single flag word.
    ''' </summary>
    Public Overrides Property SearchParentDir() As Boolean
        Get
            Return _FlgHdl.FlgState(_Flags, cFlgSrchParent)
        End Get
        Set(ByVal value As Boolean)
            _FlgHdl.FlgHandle(_Flags, cFlgSrchParent, value)
        End Set
    End Property

    Public Overrides Property SearchSubDirs() As Boolean
        Get
            Return _FlgHdl.FlgState(_Flags, cFlgSrchSubs)
        End Get
        Set(ByVal value As Boolean)
            _FlgHdl.FlgHandle(_Flags, cFlgSrchSubs, value)
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Any error is swallowed, so the caller gets no sign of failure.
    ''' </summary>
    Public Sub Delete(ByVal AsBinary As Boolean)
        Try
            Dim TmpFI As System.IO.FileInfo = Nothing

            If AsBinary = True Then
                TmpFI = New System.IO.FileInfo(_BaseDir & Name & cFleExtNmeB)
            Else
                TmpFI = New System.IO.FileInfo(_BaseDir & Name & cFleExtNmeT)
            End If

            If TmpFI.Exists = True Then
                TmpFI.Delete()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a non-empty record was produced and written. The text form is UTF-8
    ''' without a byte-order mark.
    ''' </summary>
    Public Function Write(ByVal AsBinary As Boolean) As Boolean
        Dim FS As System.IO.FileStream = Nothing


        Try
            Write = True
            Dim TmpFI As System.IO.FileInfo = Nothing

            If AsBinary = True Then
                TmpFI = New System.IO.FileInfo(_BaseDir & Name & cFleExtNmeB)
            Else
                TmpFI = New System.IO.FileInfo(_BaseDir & Name & cFleExtNmeT)
            End If

            ' An existing file is opened without truncating and cut to the new length only after the
            ' data is written. A new file first gets its folder created.
            If TmpFI.Exists = True Then
                FS = TmpFI.Open(System.IO.FileMode.Open, System.IO.FileAccess.Write, System.IO.FileShare.Read)
            Else
                If TmpFI.Directory.Exists = False Then TmpFI.Directory.Create()

                FS = TmpFI.Open(System.IO.FileMode.CreateNew, System.IO.FileAccess.Write, System.IO.FileShare.Read)
            End If

            Dim Dummy As Boolean = False

            Dim Buff() As Byte = Nothing

            ' For binary output an empty array from GetBytes is the failure signal. For text, the
            ' IsOk flag from ToSerialString is used.
            If AsBinary = True Then
                Buff = GetBytes()
                Dummy = Buff.Length > 0
            Else
                Buff = (New System.Text.UTF8Encoding).GetBytes(ToSerialString(False, Dummy))
            End If

            ' Leaving here returns False with no bytes written, so an existing file keeps its content.
            If Dummy = False Then Write = False : Exit Try

            FS.Write(Buff, 0, Buff.Length)
            FS.SetLength(Buff.Length)
            FS.Flush()
        Catch ex As Exception
            Write = False
        Finally
            _FleHdl.CloseFile(FS)
        End Try
    End Function

    ''' <summary>
    ''' Loads the whole file into memory and parses it. A missing file returns False and leaves all
    ''' values unchanged.
    ''' </summary>
    Public Function Read(ByVal AsBinary As Boolean) As Boolean
        Dim FS As System.IO.FileStream = Nothing

        Try
            Read = True

            Dim TmpFI As System.IO.FileInfo = Nothing

            If AsBinary = True Then
                TmpFI = New System.IO.FileInfo(_BaseDir & Name & cFleExtNmeB)
            Else
                TmpFI = New System.IO.FileInfo(_BaseDir & Name & cFleExtNmeT)
            End If

            If TmpFI.Exists = False Then
                Read = False
                Exit Try
            End If

            FS = TmpFI.Open(System.IO.FileMode.Open, System.IO.FileAccess.Read)

            ' CInt limits the buffer to Integer range, so a longer file throws and Read returns
            ' False.
            Dim Buff(CInt(FS.Length) - 1) As Byte
            FS.Read(Buff, 0, Buff.Length)

            If AsBinary = True Then
                Read = FromBytes(Buff, 0)
            Else
                Read = FromSerialString((New System.Text.UTF8Encoding).GetString(Buff))
            End If
        Catch ex As Exception
            Read = False
        Finally
            _FleHdl.CloseFile(FS)
        End Try
    End Function

    Public Function FromBytes(ByRef Buffer() As Byte, ByVal Offset As Integer) As Boolean Implements BinData.IKsBinSerial.FromBytes
        Try
            FromBytes = True

            ' The leading Int32 is taken as the record length excluding itself, so 4 is added to
            ' cover the prefix. Example: a prefix of 40 gives a 44-byte stream starting at Offset.
            ' A buffer too short for that throws and returns False.
            Dim PayLen As Integer = BitConverter.ToInt32(Buffer, Offset) + 4

            Dim TmpStream As New System.IO.MemoryStream(Buffer, Offset, PayLen)
            TmpStream.Position = 0

            FromBytes = FromBytes(TmpStream)
        Catch ex As Exception
            FromBytes = False
        End Try
    End Function

    ''' <summary>
    ''' Reads in the order GetBytes writes: length, tag, flags, then the assembly, file and
    ''' directory names.
    ''' </summary>
    Public Function FromBytes(ByRef Stream As System.IO.Stream) As Boolean Implements BinData.IKsBinSerial.FromBytes
        Try
            FromBytes = True

            Dim BR As New System.IO.BinaryReader(Stream)

            Dim PayLen As Long = BR.ReadInt32
            Dim Tmppos As Long = Stream.Position

            Dim BinSerType As Integer = BR.ReadInt32

            If BinSerType <> KsInstCreatorDataFile.cBinSerType Then
                FromBytes = False
                Exit Try
            End If

            Dim Cnt As Integer = 0

            With BR
                _Flags = .ReadInt32

                AssemblyName = _TxtHdl.ReadStringUTF8(.BaseStream)
                ' FileName is applied before DirectoryName, so the full path is first joined with
                ' the old directory and then rebuilt when the directory arrives.
                FileName = _TxtHdl.ReadStringUTF8(.BaseStream)
                DirectoryName = _TxtHdl.ReadStringUTF8(.BaseStream)
            End With
        Catch ex As Exception
            FromBytes = False
        End Try
    End Function

    Public Function GetBytes() As Byte() Implements BinData.IKsBinSerial.GetBytes
        Try
            Dim MS As New System.IO.MemoryStream

            If GetBytes(MS) = True Then
                GetBytes = MS.ToArray
            Else
                GetBytes = New Byte() {}
            End If

            MS.Dispose()
        Catch ex As Exception
            GetBytes = New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Appends one record at the stream's current position. The BinaryWriter is not disposed, so
    ''' the stream stays open for the caller.
    ''' </summary>
    Public Function GetBytes(ByRef Stream As System.IO.Stream) As Boolean Implements BinData.IKsBinSerial.GetBytes
        Try
            GetBytes = True

            Dim BW As New System.IO.BinaryWriter(Stream)

            Dim PayLen As Integer = GetTotalLen()

            With BW
                .Write(PayLen)
                .Write(KsInstCreatorDataFile.cBinSerType)

                Dim binErr As Boolean = False

                .Write(_Flags)

                ' Or does not short-circuit, so every string is still written after an earlier one
                ' fails. The result reports False if any write failed.
                binErr = binErr Or _
                         Not _TxtHdl.WriteStringUTF8(.BaseStream, _AsmName)

                binErr = binErr Or _
                         Not _TxtHdl.WriteStringUTF8(.BaseStream, _FileName)

                binErr = binErr Or _
                         Not _TxtHdl.WriteStringUTF8(.BaseStream, _DirName)

                GetBytes = Not binErr
            End With
        Catch ex As Exception
            GetBytes = False
        End Try
    End Function

    ''' <summary>
    ''' Four plus the UTF-8 sizes of the three strings as measured by _TxtHdl. GetTotalLen adds 4
    ''' more, and that sum is what GetBytes writes as the leading length.
    ''' </summary>
    Public Function GetPayLoadLen() As Integer Implements BinData.IKsBinSerial.GetPayLoadLen
        Try
            GetPayLoadLen = 0

            GetPayLoadLen = 4

            With _TxtHdl
                GetPayLoadLen += .GetSizeUTF8(_AsmName) + .GetSizeUTF8(_FileName) + .GetSizeUTF8(_DirName)
            End With
        Catch ex As Exception
            GetPayLoadLen = 0
        End Try
    End Function

    Public Function GetTotalLen() As Integer Implements BinData.IKsBinSerial.GetTotalLen
        Return GetPayLoadLen() + 4
    End Function

    Public Function FromSerialString(ByVal SerialData As String) As Boolean Implements Data.IKsSerialString.FromSerialString
        Try
            FromSerialString = FromSerialString(SerialData, False)
        Catch ex As Exception
            FromSerialString = False
        End Try
    End Function

    ''' <summary>
    ''' Key matching ignores case but needs the key, from the cPrm constants, at the very start of
    ''' the untrimmed line. The value is the rest of the trimmed line after the key and one
    ''' separator character. Blank lines, lines starting with an apostrophe and lines whose trimmed
    ''' text starts with REM in any case are skipped, as are unknown keys. Settings missing from the
    ''' text keep their current values. With AsBase64 the text is first decoded from Base64 as
    ''' UTF-8.
    ''' </summary>
    Public Function FromSerialString(ByVal SerialData As String, ByVal AsBase64 As Boolean) As Boolean Implements Data.IKsSerialString.FromSerialString
        Try
            FromSerialString = True

            Dim SR As System.IO.StringReader = Nothing

            If AsBase64 = True Then
                SerialData = (New System.Text.UTF8Encoding).GetString(Convert.FromBase64String(SerialData))
            End If

            SR = New System.IO.StringReader(SerialData)

            Dim TmpLine As String = String.Empty

            Do
                TmpLine = SR.ReadLine

                If String.IsNullOrEmpty(TmpLine) OrElse _
                   TmpLine.Trim.StartsWith("'") OrElse _
                   (TmpLine.Trim.ToUpper).StartsWith("REM") Then
                    ' Continue Do jumps to the While test, so the Nothing that ReadLine returns at
                    ' the end also stops the loop here.
                    Continue Do
                End If

                Select Case True
                    Case TmpLine.ToUpper.StartsWith(cPrmAsmblNme.ToUpper & ":")
                        AssemblyName = TmpLine.Trim.Substring(cPrmAsmblNme.Length + 1)

                    Case TmpLine.ToUpper.StartsWith(cPrmFleNme.ToUpper & ":")
                        FileName = TmpLine.Trim.Substring(cPrmFleNme.Length + 1)

                    Case TmpLine.ToUpper.StartsWith(cPrmDirNme.ToUpper & ":")
                        DirectoryName = TmpLine.Trim.Substring(cPrmDirNme.Length + 1)

                    ' These two keys are matched without the colon, but one character after the
                    ' key is still skipped as its separator.
                    Case TmpLine.ToUpper.StartsWith(cPrmSearchParent.ToUpper)
                        SearchParentDir = KsStdHelper.StringToBool(TmpLine.Trim.Substring(cPrmSearchParent.Length + 1))

                    Case TmpLine.ToUpper.StartsWith(cPrmSearchSub.ToUpper)
                        SearchSubDirs = KsStdHelper.StringToBool(TmpLine.Trim.Substring(cPrmSearchSub.Length + 1))
                End Select
            Loop While TmpLine IsNot Nothing
        Catch ex As Exception
            FromSerialString = False
        End Try
    End Function

    ''' <summary>
    ''' Plain-text form. The success flag is discarded, and an error gives an empty string.
    ''' </summary>
    Public Function ToSerialString() As String Implements Data.IKsSerialString.ToSerialString
        Try
            Return ToSerialString(False, False)
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Writes five lines, each ending in Environment.NewLine. The booleans go through
    ''' KsStdHelper.BoolToString and are read back with StringToBool. With AsBase64, the UTF-8 bytes
    ''' of the whole text are Base64-encoded.
    ''' </summary>
    Public Function ToSerialString(ByVal AsBase64 As Boolean, ByRef IsOk As Boolean) As String Implements Data.IKsSerialString.ToSerialString
        Try
            IsOk = True

            Dim SB As New System.Text.StringBuilder

            SB.AppendLine("AssemblyName:" & AssemblyName)
            SB.AppendLine("FileName:" & FileName)
            SB.AppendLine("DirectoryName:" & DirectoryName)

            SB.AppendLine("SearchParentDir:" & KsStdHelper.BoolToString(Me.SearchParentDir))
            SB.AppendLine("SearchSubDir:" & KsStdHelper.BoolToString(Me.SearchSubDirs))

            If AsBase64 = True Then
                Return Convert.ToBase64String((New System.Text.UTF8Encoding).GetBytes(SB.ToString))
            Else
                Return SB.ToString
            End If
        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function
#End Region

End Class
End Namespace
