Namespace FileSys.Info
    ''' <summary>
    ''' Second half of KsFsysInfoItemSource: taking over the data of a directory or file below the
    ''' base directory.
    ''' </summary>
    Partial Public Class KsFsysInfoItemSource

        ''' <summary>
        ''' Name and times of the entry. FullName is the path below the base directory, led by the
        ''' alias of the base directory (or its name when no alias is set).
        ''' </summary>
        Private Sub SetCommonData(ByVal Info As IO.FileSystemInfo)
            Dim BaseName As String = ("" & _Alias).Trim
            If String.IsNullOrEmpty(BaseName) Then BaseName = _BaseDir.Name
            _FullName = BaseName & Info.FullName.Substring(_BaseDir.FullName.TrimEnd(_DirSepChar.ToCharArray).Length)
            _Name = Info.Name
            _Extention = Info.Extension
            _CreationTimeUTC = Info.CreationTimeUtc
            _LastAccessUTC = Info.LastAccessTimeUtc
            _LastWriteUTC = Info.LastWriteTimeUtc
            _HdlFlgs.FlgHandle(_Flags, cFlgArch, (Info.Attributes And IO.FileAttributes.Archive) = IO.FileAttributes.Archive)
        End Sub

        Private Function SetDirData(ByVal Info As IO.DirectoryInfo) As Boolean
            Try
                Info.Refresh()
                If Not Info.Exists Then Return False
                SetCommonData(Info)
                _HdlFlgs.FlgHandle(_Flags, cFlgIsDir, True)
                _HdlFlgs.FlgHandle(_Flags, cFlgIsFle, False)
                _Length = 0
                _FileCount = Info.GetFiles.Length
                _SubDirCount = Info.GetDirectories.Length
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function SetFileData(ByVal Info As IO.FileInfo) As Boolean
            Try
                Info.Refresh()
                If Not Info.Exists Then Return False
                SetCommonData(Info)
                _HdlFlgs.FlgHandle(_Flags, cFlgIsDir, False)
                _HdlFlgs.FlgHandle(_Flags, cFlgIsFle, True)
                _Length = Info.Length
                _FileCount = -1
                _SubDirCount = -1
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class
End Namespace
