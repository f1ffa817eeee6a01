' Shared helpers for cutting strings to a fixed width, resolving placeholder path prefixes to
' special folders, and ordering and formatting dates. StringTrim and GetAbsolutePath report errors
' as TmxBaseFctnException carrying their own qualified name. DateFormat catches errors and returns
' an empty string instead. DateFormat relies on SwapDates so that its two bounds may be given in
' either order.
Option Explicit On
Imports System
Imports System.Reflection
Imports Weltenor.Common.Exceptions

Namespace Tools.Misc

    <TmxCodeInfo("Jan Beispiel", "2010-08-10", "0.9.1", LastChangeDesc:="Eine allgemeine Clone-Funktion implementiert")>
    Public Class TmxTools

        <TmxCodeInfo("Jan Beispiel", "2009-11-15", "1.0.0")>
        Public Shared Function StringTrim(ByVal Data As String, ByVal Length As Integer) As String
            ' Negative lengths are rejected before any string work, wrapped as an
            ' ArgumentOutOfRangeException inside a TmxBaseFctnException.
            If Length < 0 Then
                Throw New TmxBaseFctnException("Fehler bei einer Funktionsausführung", "Weltenor.Common.Tools.Misc.TmxTools.StringTrim", New ArgumentOutOfRangeException("Length", Length, "Der Wert für die Länge darf nicht unter 0 liegen!"))
            End If
            Try
                ' Concatenating with String.Empty turns Nothing into an empty string, and PadRight
                ' ensures at least Length characters so Substring cannot run past the end. For
                ' example, ("Hallo Welt", 5) gives "Hallo", and ("ab", 5) pads to "ab   " and
                ' trims back to "ab". Leading spaces are trimmed as well, and Length 0 gives an
                ' empty string.
                Return (String.Empty & Data).PadRight(Length).Substring(0, Length).Trim()
            Catch ex As Exception
                Throw New TmxBaseFctnException("Fehler bei einer Funktionsausführung", "Weltenor.Common.Tools.Misc.TmxTools.StringTrim", ex)
            End Try
        End Function

        <TmxCodeInfo("Jan Beispiel", "2009-11-18", "1.0.0")>
        Public Shared Function GetAbsolutePath(ByVal FileName As String) As String
            ' Without an assembly, $Exec$ resolves to the directory of the assembly that contains
            ' TmxTools.
            Return GetAbsolutePath(FileName, Nothing)
        End Function

        <TmxCodeInfo("Jan Beispiel", "2009-11-18", "1.0.0")>
        Public Shared Function GetAbsolutePath(ByVal FileName As String, ByVal CurrentAssembly As Assembly) As String
            '---------------------------------------------------------------------------------------------------------------------
            ' Ermittelt den absoluten Pfad zur angegebenen Datei. Sofern der Pfad dynamische Komponenten besitzt
            ' Hier ein Beispiel: $AppData$\Weltenor\MyApp\Test.txt
            '
            ' $Exec$        ->  Ausführungspfad               der Anwendung
            ' $AppData$     ->  Anwendungsdaten-Pfad          "
            ' $ComAppData$  ->  Gemeinsame Anwendungsdaten    "
            ' $LocalAppData$->  Lokale Anwendungsdaten        "
            ' $Cookies$     ->  Cookies-Pfad                  "
            ' $DeskTop$     ->  Desktop-Ordner                "
            ' $Favs$        ->  Favoriten-Ordner              "
            ' $History$     ->  Verlaufs-Ordner               "
            ' $INetCache$   ->  Internet-Cache-Pfad           "
            ' $Programs$    ->  Programme-Pfad                "
            ' $MyComp$      ->  MyComp-Pfad                   "
            ' $MyMusic$     ->  MyMusic-Pfad                  "
            ' $MyPics$      ->  MyPics-Pfad                   "
            ' $Recent$      ->  Zuletzt benutzte Dateien Pfad "
            ' $SendTo$      ->  SendTo-Pfad                   "
            ' $StartMenue$  ->  Pfad zum Startmenue           "
            ' $Startup$     ->  Autostart-Pfad                "
            ' $Sys$         ->  Systempfad                    "
            ' $Temp$        ->  Vorlagen-Pfad                 "
            ' $DeskDir$     ->  Desktop-Pfad                  "
            ' $Personal$    ->  Eigene Dateien Pfad           "
            ' $MyDocs$      ->  MyDocs-Pfad                   "
            ' $ProgFiles$   ->  Programme-Pfad                "
            ' $ComProgFiles$->  Gemeinsamer Programme-Pfad    "
            '---------------------------------------------------------------------------------------------------------------------
            Dim StaticKeys() As String =
            {
                "$Exec$", "$AppData$", "$ComAppData$", "$LocalAppData$", "$Cookies$", "$DeskTop$", "$Favs$", "$History$", "$INetCache$", "$Programs$",
                "$MyComp$", "$MyMusic$", "$MyPics$", "$Recent$", "$SendTo$", "$StartMenue$", "$Startup$", "$Sys$", "$Temp$", "$DeskDir$", "$Personal$",
                "$MyDocs$", "$ProgFiles$", "$ComProgFiles$"
            }
            ' Only a placeholder at the very start of FileName is recognised; with no match, the
            ' name is returned unchanged.
            Dim StrAbsolutePath As String = FileName
            Dim Executable As String = String.Empty
            Dim CurrentType As Type
            Dim Exception As Exception = Nothing
            Dim PathKey As String
            Dim I As Int32

            'Pfad der Executable ermitteln
            Try
                ' The directory is the assembly location cut at its last backslash, so
                ' C:\App\bin\Lib.dll gives C:\App\bin with no trailing separator. A new TmxTools
                ' instance supplies the type whose assembly is used when none is passed in.
                If CurrentAssembly Is Nothing Then
                    CurrentType = (New TmxTools).GetType()
                    Executable = CurrentType.Assembly.Location
                    Executable = Executable.Substring(0, Executable.LastIndexOf("\"))
                Else
                    Executable = CurrentAssembly.Location
                    Executable = Executable.Substring(0, Executable.LastIndexOf("\"))
                End If
            Catch ex As Exception
                ' A failure here is stored rather than thrown, because the directory is needed
                ' only when FileName starts with $Exec$; the other placeholders still resolve.
                Exception = ex
                Executable = String.Empty
            End Try

            ' The key is everything before the first backslash, or the whole name when there is
            ' none, so $AppData$\Weltenor\MyApp\Test.txt gives $AppData$. FileName must not be
            ' Nothing, since IndexOf is called on it.
            If FileName.IndexOf("\") >= 0 Then
                PathKey = FileName.Substring(0, FileName.IndexOf("\"))
            Else
                PathKey = FileName
            End If

            ' The key is compared case-insensitively against the table, and the index of the match
            ' selects the folder. The order of StaticKeys and the Case numbers must therefore stay
            ' in step. The first match ends the loop.
            For I = StaticKeys.GetLowerBound(0) To StaticKeys.GetUpperBound(0)
                If StaticKeys(I).ToLower = PathKey.ToLower Then
                    Select Case I
                        Case 0
                            ' The stored failure is raised only here, wrapped in a
                            ' TmxBaseFctnException, because $Exec$ cannot be resolved without the
                            ' directory.
                            If Exception IsNot Nothing Then
                                Throw New TmxBaseFctnException("Fehler bei einer Funktionsausführung", "Weltenor.Common.Tools.Misc.TmxTools.GetAbsolutePath", Exception)
                            End If
                            ' Replace substitutes every occurrence of the key in FileName, not
                            ' only the leading one.
                            StrAbsolutePath = FileName.Replace(PathKey, Executable)

                        Case 1
                            '$AppData$ -> Anwendungsdaten. ApplicationData, CurrentUserApplicationSettings
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))

                        Case 2
                            '$ComAppData$ -> Gemeinsame Anwendungsdaten. CommonApplicationData, LocalMachineAppSettings
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))

                        Case 3
                            '$LocalAppData$ -> Lokale Anwendungsdaten. LocalApplicationData
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData))

                        ' Each Case maps one key to an Environment.SpecialFolder. GetFolderPath
                        ' returns an empty string for a folder that does not exist on the machine,
                        ' which leaves the rest of the path relative.
                        Case 4
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Cookies))

                        Case 5
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Desktop))

                        Case 6
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Favorites))

                        Case 7
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.History))

                        Case 8
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.InternetCache))

                        Case 9
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Programs))

                        Case 10
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.MyComputer))

                        Case 11
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.MyMusic))

                        Case 12
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.MyPictures))

                        Case 13
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Recent))

                        Case 14
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.SendTo))

                        Case 15
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.StartMenu))

                        Case 16
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Startup))

                        Case 17
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.System))

                        ' $Temp$ maps to the Templates folder, not to a temporary-files directory.
                        Case 18
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Templates))

                        Case 19
                            '$DeskDir$ -> Desktop-Pfad    DesktopDirectory
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.DesktopDirectory))

                        Case 20
                            '$Personal$ -> Eigene Dateien Pfad     Personal, MyDocuments
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Personal))

                        ' $Personal$ and $MyDocs$ resolve to the same folder.
                        Case 21
                            '$MyDocs$ -> MyDocs-Pfad       Personal, MyDocuments
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.Personal))

                        Case 22
                            '$ProgFiles$ -> Programme-Pfad     ProgramFiles
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles))

                        Case 23
                            '$ComProgFiles$ -> Gemeinsamer Programme-Pfad     CommonProgramFiles
                            StrAbsolutePath = FileName.Replace(PathKey, Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles))

                        Case Else
                            StrAbsolutePath = FileName
                    End Select

                    Exit For
                End If
            Next

            Return StrAbsolutePath
        End Function

        ''' <summary>
        ''' Orders the two dates in place so that From is never later than UpTo; equal dates are
        ''' left as they are.
        ''' </summary>
        Public Shared Sub SwapDates(ByRef From As DateTime, ByRef UpTo As DateTime)
            Dim FromTemp As DateTime

            If UpTo < From Then
                FromTemp = From
                From = UpTo
                UpTo = FromTemp
            End If
        End Sub

        Public Overloads Shared Function DateFormat(ByVal [Date] As DateTime) As String
            ' Uses a fixed default window, and dates outside it give an empty string.
            Return DateFormat([Date], #1/1/2000#, #12/31/2099#)
        End Function

        Public Overloads Shared Function DateFormat(ByVal [Date] As DateTime, ByVal Lower As DateTime, ByVal Upper As DateTime) As String
            Dim StrReturn As String
            Dim LastException As Exception

            Try
                ' Lower and Upper are ByVal copies, so swapping them normalises the window only
                ' here and leaves the caller's values untouched.
                SwapDates(Lower, Upper)

                With [Date]
                    ' Both bounds are exclusive: a date equal to Lower or Upper also yields an
                    ' empty string, so only dates strictly between them are formatted.
                    If [Date] <= Lower Then
                        StrReturn = String.Empty
                    ElseIf [Date] >= Upper Then
                        StrReturn = String.Empty
                    Else
                        ' In this format '/' stands for the current culture's date separator, so
                        ' the text may show dots or dashes depending on the culture.
                        StrReturn = [Date].ToString("dd/MM/yyyy")
                    End If
                End With
            Catch ex As Exception
                ' A formatting error is swallowed and, like an out-of-range date, results in an
                ' empty string.
                LastException = ex
                StrReturn = String.Empty
            End Try

            Return StrReturn
        End Function
    End Class
End Namespace
