' Groups region color sets under one theme name and looks them up case-insensitively, because each
' region name is lower-cased on insert and on every lookup. Callers either fill a theme with
' AddRegion or take a ready-made one from GetLightTheme or GetDark1Theme. They then read colors as
' whole KsRegionColors objects through the default property, or one color at a time through the
' per-color functions. When a region is missing, those functions fall back to White for the
' background and Black for every other color. AddRegion, RemoveRegion, the lookups and the factory
' functions catch exceptions and return False, Nothing, a fallback color, an empty collection or
' an "ERROR" theme instead of throwing.
Namespace Colors
Public Class KsThemeColors
    ''' <summary>
    ''' Starting at String.Empty means the parameterless constructor gives ThemeName as "" rather
    ''' than Nothing.
    ''' </summary>
    Private _ThemeName As String = String.Empty
    ''' <summary>
    ''' Keys are lower-cased region names. Values are the same KsRegionColors objects passed to
    ''' AddRegion, held by reference.
    ''' </summary>
    Private _DictCols As New Dictionary(Of String, KsRegionColors)

    Public Sub New()
    End Sub

    Public Sub New(Name As String)
        ' Trimmed in the same way as KsRegionColors names, so a Nothing argument becomes "".
        _ThemeName = (String.Empty + Name).Trim
    End Sub

    Public ReadOnly Property ThemeName As String
        Get
            Return _ThemeName
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _DictCols.Count
        End Get
    End Property

    ''' <summary>
    ''' Removes every region but keeps ThemeName.
    ''' </summary>
    Public Sub Clear()
        _DictCols.Clear()
    End Sub

    ''' <summary>
    ''' Adds a new region or replaces an existing one. A region named "MAIN" added after "Main"
    ''' overwrites it under the key "main", and the call still returns True. A Nothing region
    ''' returns False. A region whose Name is Nothing fails in ToLower, and that failure is caught
    ''' as False.
    ''' </summary>
    Public Function AddRegion(Region As KsRegionColors) As Boolean

        Try
            If Region Is Nothing Then Return False
            If _DictCols.ContainsKey(Region.Name.ToLower) Then
                _DictCols(Region.Name.ToLower) = Region
            Else
                _DictCols.Add(Region.Name.ToLower, Region)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function RemoveRegion(RegionName As String) As Boolean

        Try
            ' Returns True whether or not the name was present, so True means only that no
            ' exception occurred. A Nothing RegionName fails in ToLower and gives False.
            If _DictCols.ContainsKey(RegionName.ToLower) Then _DictCols.Remove(RegionName.ToLower)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function RemoveRegion(Region As KsRegionColors) As Boolean

        Try
            If Region Is Nothing Then Return False
            ' Removes by name, so it deletes whatever region currently holds that lower-cased
            ' name, even if it is a different object with the same name.
            Return RemoveRegion(Region.Name)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills a new VB Collection with the lower-cased keys, not the names as they were first cased.
    ''' For example, a region added as "AccentDark" is listed as "accentdark". The order follows the
    ''' dictionary's enumeration.
    ''' </summary>
    Public Function GetRegionNames() As Collection
        Dim Clct As Collection
        Dim RgnName As String

        Try
            Clct = New Collection
            For Each RgnName In _DictCols.Keys : Clct.Add(RgnName) : Next
            Return Clct
        Catch ex As Exception
            Return New Collection
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing for an unknown or Nothing name instead of throwing, so callers must check
    ''' the result before reading colors from it.
    ''' </summary>
    Default Public ReadOnly Property Region(RegionName As String) As KsRegionColors
        Get

            Try
                If _DictCols.ContainsKey(RegionName.ToLower) Then
                    Return _DictCols(RegionName.ToLower)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property

    ''' <summary>
    ''' A missing region gives White here, while every other per-color function gives Black. A
    ''' Nothing name reaches the Catch and also gives White.
    ''' </summary>
    Public Function BackColor(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).BackColor
            Else
                Return Drawing.Color.White
            End If
        Catch ex As Exception
            Return Drawing.Color.White
        End Try
    End Function

    ''' <summary>
    ''' This function and the five after it share one pattern. Each lower-cases the name and reads
    ''' the matching property of the stored region. Each returns Black when the name is absent or
    ''' Nothing.
    ''' </summary>
    Public Function BorderColor1(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).BorderColor1
            Else
                Return Drawing.Color.Black
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

    Public Function BorderColor2(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).BorderColor2
            Else
                Return Drawing.Color.Black
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

    Public Function FontColor1(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).FontColor1
            Else
                Return Drawing.Color.Black
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

    Public Function FontColor2(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).FontColor2
            Else
                Return Drawing.Color.Black
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

    Public Function FontColor3(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).FontColor3
            Else
                Return Drawing.Color.Black
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

    Public Function SelectColor1(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).SelectColor1
            Else
                Return Drawing.Color.Black
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

    Public Function SelectColor2(ByVal RegionName As String) As Drawing.Color

        Try
            If _DictCols.ContainsKey(RegionName.ToLower) Then
                Return _DictCols(RegionName.ToLower).SelectColor2
            Else
                Return Drawing.Color.Black
            End If
        Catch ex As Exception
            Return Drawing.Color.Black
        End Try
    End Function

    ''' <summary>
    ''' Each call builds a fresh object with the same KsOsCtrl values that both theme factories add.
    ''' A caller can therefore put it into a theme without sharing it with another theme.
    ''' </summary>
    Public Shared Function GetStandardOsCtrlRegion() As KsRegionColors

        Try
            Return New KsRegionColors("KsOsCtrl", Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(195, 196, 201), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 153, 153), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(229, 229, 229), Drawing.Color.FromArgb(255, 0, 0))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetLightTheme() As KsThemeColors
        Dim Rgn As KsRegionColors

        Try
            ' Assigning to the function name sets the return value. When the Try block completes,
            ' the theme with its eight regions is returned.
            GetLightTheme = New KsThemeColors("Light")

            ' Arguments follow the constructor order: back, border1, border2, font1, font2, font3,
            ' select1, select2. Here KsOsCtrl gets a white background, black FontColor1 and red
            ' SelectColor2.
            Rgn = New KsRegionColors("KsOsCtrl", Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(195, 196, 201), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 153, 153), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(229, 229, 229), Drawing.Color.FromArgb(255, 0, 0))
            GetLightTheme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Main", Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(195, 196, 201), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(215, 188, 138), Drawing.Color.FromArgb(153, 0, 0))
            GetLightTheme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Dark", Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(215, 188, 138), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(215, 188, 138))
            GetLightTheme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Light", Drawing.Color.FromArgb(240, 240, 240), Drawing.Color.FromArgb(195, 196, 201), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(215, 188, 138), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(215, 188, 138))
            GetLightTheme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Attention", Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(215, 188, 138), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(215, 188, 138))
            GetLightTheme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Info", Drawing.Color.FromArgb(51, 125, 149), Drawing.Color.FromArgb(43, 103, 123), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(255, 255, 255))
            GetLightTheme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Accent", Drawing.Color.FromArgb(215, 188, 138), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(255, 255, 255))
            GetLightTheme.AddRegion(Rgn)

            Rgn = New KsRegionColors("AccentDark", Drawing.Color.FromArgb(209, 177, 119), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(255, 255, 255))
            GetLightTheme.AddRegion(Rgn)
        Catch ex As Exception
            ' On any failure the caller gets an empty theme named "ERROR" rather than Nothing, so
            ' ThemeName is the only sign of the failure. Any regions already added are discarded.
            Return New KsThemeColors("ERROR")
        End Try
    End Function

    Public Shared Function GetDark1Theme() As KsThemeColors
        Dim Rgn As KsRegionColors

        Try
            ' Uses the same eight region names as the light theme, so name lookups work in either
            ' theme. Only the colors differ, except KsOsCtrl, which is identical in both.
            GetDark1Theme = New KsThemeColors("Dark1")

            Rgn = New KsRegionColors("KsOsCtrl", Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(85, 93, 99), Drawing.Color.FromArgb(195, 196, 201), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 153, 153), Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(229, 229, 229), Drawing.Color.FromArgb(255, 0, 0))
            GetDark1Theme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Main", Drawing.Color.FromArgb(8, 9, 10), Drawing.Color.FromArgb(112, 116, 125), Drawing.Color.FromArgb(86, 92, 98), Drawing.Color.FromArgb(235, 235, 236), Drawing.Color.FromArgb(147, 175, 185), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(42, 46, 57), Drawing.Color.FromArgb(153, 0, 0))
            GetDark1Theme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Dark", Drawing.Color.FromArgb(255, 255, 255), Drawing.Color.FromArgb(144, 144, 144), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(0, 0, 0), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(41, 46, 49), Drawing.Color.FromArgb(42, 46, 57), Drawing.Color.FromArgb(147, 175, 185))
            GetDark1Theme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Light", Drawing.Color.FromArgb(44, 50, 53), Drawing.Color.FromArgb(86, 92, 98), Drawing.Color.FromArgb(156, 169, 173), Drawing.Color.FromArgb(242, 242, 242), Drawing.Color.FromArgb(147, 175, 185), Drawing.Color.FromArgb(108, 108, 108), Drawing.Color.FromArgb(186, 213, 223), Drawing.Color.FromArgb(168, 168, 168))
            GetDark1Theme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Attention", Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(196, 196, 196), Drawing.Color.FromArgb(53, 59, 63), Drawing.Color.FromArgb(196, 196, 196), Drawing.Color.FromArgb(72, 72, 72), Drawing.Color.FromArgb(38, 40, 42), Drawing.Color.FromArgb(207, 207, 207), Drawing.Color.FromArgb(98, 98, 98))
            GetDark1Theme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Info", Drawing.Color.FromArgb(241, 193, 115), Drawing.Color.FromArgb(73, 76, 77), Drawing.Color.FromArgb(207, 207, 207), Drawing.Color.FromArgb(73, 76, 77), Drawing.Color.FromArgb(192, 110, 32), Drawing.Color.FromArgb(244, 229, 202), Drawing.Color.FromArgb(207, 207, 207), Drawing.Color.FromArgb(98, 98, 98))
            GetDark1Theme.AddRegion(Rgn)

            Rgn = New KsRegionColors("Accent", Drawing.Color.FromArgb(51, 55, 56), Drawing.Color.FromArgb(91, 98, 103), Drawing.Color.FromArgb(63, 67, 69), Drawing.Color.FromArgb(147, 175, 185), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(196, 196, 196), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(42, 46, 57))
            GetDark1Theme.AddRegion(Rgn)

            Rgn = New KsRegionColors("AccentDark", Drawing.Color.FromArgb(73, 76, 77), Drawing.Color.FromArgb(91, 98, 103), Drawing.Color.FromArgb(63, 67, 69), Drawing.Color.FromArgb(147, 175, 185), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(196, 196, 196), Drawing.Color.FromArgb(153, 0, 0), Drawing.Color.FromArgb(42, 46, 57))
            GetDark1Theme.AddRegion(Rgn)
        Catch ex As Exception
            ' Fails in the same way as GetLightTheme: an empty theme named "ERROR" replaces any
            ' partly built one.
            Return New KsThemeColors("ERROR")
        End Try
    End Function

End Class
End Namespace
