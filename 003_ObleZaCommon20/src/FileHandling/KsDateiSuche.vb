' Lists, finds the first of, or counts the plain files in one folder that match a wildcard mask,
' using the kernel32 FindFirstFile, FindNextFile and FindClose calls. The short overloads only
' fill in defaults ("*.*", full paths, a limit of 0 or 1) and forward to three worker methods.
' Each worker normalizes the folder and mask the same way, walks the find handle and skips ".",
' ".." and directory entries. The string worker returns names or full paths, the object worker
' wraps each hit in a FileInfo, and the counter only counts. No state is kept between calls, and
' each search opens and closes its own handle.
Option Explicit On
Option Infer On
Option Strict On


Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports System.Linq


Namespace FileHandling


Public Class KsDateiSuche
    Private Declare Unicode Function FindNextFile Lib "kernel32" (ByVal hFindFile As IntPtr, ByRef lpFindFileData As WIN32_FIND_DATA) As Boolean
    Private Declare Unicode Function FindFirstFile Lib "kernel32" (ByVal lpFileName As String, ByRef lpFindFileData As WIN32_FIND_DATA) As IntPtr
    Private Declare Function FindClose Lib "kernel32.dll" (ByVal hFindFile As IntPtr) As Boolean
    <DllImport("kernel32.dll", EntryPoint:="DeleteFile", CharSet:=CharSet.Unicode, SetLastError:=True)> Private Shared Function DeleteFile(ByVal path As String) As Boolean
    End Function
    
    ''' <summary>
    ''' Managed copy of the native find-data record, laid out sequentially so the marshaller fills
    ''' it field by field; cFileName holds up to cMAX_PATH characters and cAlternateFileName holds
    ''' the 14-character short name.
    ''' </summary>
    <StructLayoutAttribute(LayoutKind.Sequential, CharSet:=CharSet.Auto)> _
    Public Structure WIN32_FIND_DATA
        Public dwFileAttributes As UInteger
        Public ftCreationTime As ComTypes.FILETIME
        Public ftLastAccessTime As ComTypes.FILETIME
        Public ftLastWriteTime As ComTypes.FILETIME
        ''' <summary>
        ''' The file size is split into two 32-bit halves: size = nFileSizeHigh * 2^32 +
        ''' nFileSizeLow.
        ''' </summary>
        Public nFileSizeHigh As UInteger
        Public nFileSizeLow As UInteger
        Public dwReserved0 As UInteger
        Public dwReserved1 As UInteger
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=cMAX_PATH)> Public cFileName As String
        <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)> Public cAlternateFileName As String
    End Structure

    Const cMAX_PATH As Integer = 260
    ''' <summary>
    ''' FindFirstFile returns this value as a handle when nothing matches or the path cannot be
    ''' searched, so the workers compare against New IntPtr(cINVALID_HANDLE_VALUE).
    ''' </summary>
    Const cINVALID_HANDLE_VALUE As Integer = -1


    Public Function FindeErsteDateiStr(ByVal Ordner As String) As String


        ' Defaults to full paths.
        Return FindeErsteDateiStr(Ordner, True)


    End Function

    Public Function FindeErsteDateiStr(ByVal Ordner As String, _
                                       ByVal VollstName As Boolean) As String


        ' A limit of 1 stops the search after the first file, so the result is the first hit in
        ' the order the file system reports, not the first in sorted order.
        Dim StrLi As List(Of String) = FindeDateienStr(Ordner, "*.*", VollstName, 1)


        ' An empty result, whether from no match or from an unsearchable folder, is reported as
        ' String.Empty.
        If StrLi.Count < 1 Then
            Return String.Empty
        End If

        Return StrLi(0)


    End Function


    Public Function FindeErsteDateiStr(ByVal Ordner As String, _
                                       ByVal SuchMaske As String, _
                                       ByVal VollstName As Boolean) As String


        Dim StrLi As List(Of String) = FindeDateienStr(Ordner, SuchMaske, VollstName, 1)


        If StrLi.Count < 1 Then
            Return String.Empty
        End If

        Return StrLi(0)


    End Function


    Public Function FindeErsteDateiObj(ByVal Ordner As String) As FileInfo


        Return FindeErsteDateiObj(Ordner, "*.*")


    End Function


    Public Function FindeErsteDateiObj(ByVal Ordner As String, _
                                       ByVal SuchMaske As String) As FileInfo


        Dim ObjLi As List(Of FileInfo) = FindeDateienObj(Ordner, SuchMaske, 1)


        ' Unlike the string variant, an empty result gives Nothing here, so callers must check for
        ' it.
        If ObjLi.Count < 1 Then
            Return Nothing
        End If

        Return ObjLi(0)


    End Function


    Public Function FindeDateienStr(ByVal Ordner As String) As List(Of String)

        Return FindeDateienStr(Ordner, "*.*")

    End Function


    Public Function FindeDateienStr(ByVal Ordner As String, _
                                    ByVal SuchMaske As String) As List(Of String)

        ' MaxAnz = 0 means no limit.
        Return FindeDateienStr(Ordner, SuchMaske, True, 0)

    End Function


    Public Function FindeDateienStr(ByVal Ordner As String, _
                                    ByVal SuchMaske As String, _
                                    ByVal VollstName As Boolean, _
                                    ByVal MaxAnz As Integer) As List(Of String)

        Dim StrLi As New List(Of String)
        Dim hFile As IntPtr
        Dim FileData As New WIN32_FIND_DATA
        Dim Such As String

        ' Prefixing String.Empty turns a Nothing mask into "", so both null and blank masks fall
        ' back to "*.*".
        SuchMaske = (String.Empty & SuchMaske).Trim
        If String.IsNullOrEmpty(SuchMaske) Then SuchMaske = "*.*"
        ' Trailing separators are stripped and exactly one is appended; e.g. " C:\Data\\ " with
        ' mask "*.txt" gives the pattern "C:\Data\*.txt", and a Nothing folder becomes a bare
        ' separator.
        Ordner = (String.Empty & Ordner).Trim.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

        Such = Ordner & SuchMaske
        hFile = FindFirstFile(Such, FileData)

        If hFile <> New IntPtr(cINVALID_HANDLE_VALUE) Then
            Do
                ' The native search also reports the "." and ".." pseudo-entries, which must not
                ' be counted as files.
                If Not FileData.cFileName = "." AndAlso Not FileData.cFileName = ".." Then
                    ' Testing the Directory attribute bit drops subfolders, so only files are
                    ' returned and the search never descends into them.
                    If CBool(FileData.dwFileAttributes And FileAttributes.Directory) = False Then
                        If VollstName Then
                            ' Ordner already ends with one separator, so Combine just appends the
                            ' name.
                            StrLi.Add(IO.Path.Combine(Ordner, FileData.cFileName))
                        Else
                            StrLi.Add(FileData.cFileName)
                        End If
                        ' A MaxAnz of zero or less disables the limit; Exit Do leaves the loop but
                        ' still reaches FindClose below.
                        If MaxAnz > 0 Then
                            If StrLi.Count = MaxAnz Then Exit Do
                        End If
                    End If
                End If
            Loop While FindNextFile(hFile, FileData) = True
            ' Releases the find handle; only a valid handle gets here.
            FindClose(hFile)
        End If

        Return StrLi
    End Function


    Public Function FindeDateienObj(ByVal Ordner As String) As List(Of FileInfo)

        Return FindeDateienObj(Ordner, "*.*")

    End Function

    Public Function FindeDateienObj(ByVal Ordner As String, _
                                    ByVal SuchMaske As String) As List(Of FileInfo)

        Return FindeDateienObj(Ordner, SuchMaske, 0)

    End Function


    Public Function FindeDateienObj(ByVal Ordner As String, _
                                        ByVal SuchMaske As String, _
                                        ByVal MaxAnz As Integer) As List(Of FileInfo)

        Dim ObjLi As New List(Of FileInfo)
        Dim hFile As IntPtr
        Dim FileData As New WIN32_FIND_DATA
        Dim Such As String

        SuchMaske = (String.Empty & SuchMaske).Trim
        If String.IsNullOrEmpty(SuchMaske) Then SuchMaske = "*.*"
        Ordner = (String.Empty & Ordner).Trim.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

        Such = Ordner & SuchMaske
        hFile = FindFirstFile(Such, FileData)

        If hFile <> New IntPtr(cINVALID_HANDLE_VALUE) Then
            Do
                If Not FileData.cFileName = "." AndAlso Not FileData.cFileName = ".." Then
                    If CBool(FileData.dwFileAttributes And FileAttributes.Directory) = False Then
                        ' Each hit is wrapped in a FileInfo built from its full path.
                        ObjLi.Add(New System.IO.FileInfo(IO.Path.Combine(Ordner, FileData.cFileName)))
                        If MaxAnz > 0 Then
                            If ObjLi.Count = MaxAnz Then Exit Do
                        End If
                    End If
                End If
            Loop While FindNextFile(hFile, FileData) = True
            FindClose(hFile)
        End If

        Return ObjLi

    End Function


    Public Function DateienZaehlen(ByVal Ordner As String) As Integer

        Return DateienZaehlen(Ordner, "*.*")

    End Function

    Public Function DateienZaehlen(ByVal Ordner As String, _
                                        ByVal SuchMaske As String) As Integer

        Dim i As Integer
        Dim hFile As IntPtr
        Dim FileData As New WIN32_FIND_DATA
        Dim Such As String

        SuchMaske = (String.Empty & SuchMaske).Trim
        If String.IsNullOrEmpty(SuchMaske) Then SuchMaske = "*.*"
        Ordner = (String.Empty & Ordner).Trim.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

        Such = Ordner & SuchMaske
        hFile = FindFirstFile(Such, FileData)

        If hFile <> New IntPtr(cINVALID_HANDLE_VALUE) Then
            Do
                If Not FileData.cFileName = "." AndAlso Not FileData.cFileName = ".." Then
                    If CBool(FileData.dwFileAttributes And FileAttributes.Directory) = False Then
                        ' Only files that pass both filters are counted.
                        i += 1
                    End If
                End If
            Loop While FindNextFile(hFile, FileData) = True
            FindClose(hFile)
        End If

        ' Returns 0 when nothing matches or the handle was invalid.
        Return i

    End Function

End Class
End Namespace
