''' <summary>
''' Helper class for German holidays
''' </summary>
Public Class KsHolidays
    '''<summary>
    '''Enumeration for all german/swiss holidays
    '''</summary>
    <Flags>
    Public Enum KsHolidayType
        ''' <summary>Unbekannt</summary>
        Unbekannt = 0
        ''' <summary>Neujahr / New Years Day</summary>
        Neujahr = 1
        ''' <summary>Hl. 3 Könige</summary>
        Hl3Koenige = 2
        ''' <summary>Rosenmontag / Mardi Gras</summary>
        Rosenmontag = 4
        ''' <summary>Karfreitag / Good Friday</summary>
        Karfreitag = 8
        ''' <summary>Ostersonntag / Easter Day</summary>
        OsterSo = 16
        ''' <summary>Ostermontag / Easter Monday</summary>
        OsterMo = 32
        ''' <summary>1. Mai / Labour Day in Germany</summary>
        ErsterMai = 64
        ''' <summary>Christi Himmelfahrt / Ascension Day</summary>
        Himmelfahrt = 128
        ''' <summary>Pfingstsonntag / Whit Sunday</summary>
        PfingstSo = 256
        ''' <summary>Pfingstmontag / Whit Monday</summary>
        PfingstMo = 512
        ''' <summary>Fronleichnam / Corpus Christi Day</summary>
        FronLeichnam = 1024
        ''' <summary>Bundesfeiertag (Schweiz) / Bundesfeiertag</summary>
        Bundesfeier = 2048
        ''' <summary>Friedensfest (nur in Augsburg) / Verfassungstag (Berlin)</summary>
        AugsbFrieden = 4096
        ''' <summary>Mariä Himmelfahrt / Assumption</summary>
        MariaHimmel = 8192
        ''' <summary>Tag der Deutschen Einheit / Reunification Day</summary>
        DeutEinheit = 16384
        ''' <summary>Nationalfeiertag (Österreich)</summary>
        NationalFeier = 32768
        ''' <summary>Reformationstag</summary>
        ReformationsTagDE = 65536
        ''' <summary>Allerheiligen / All Saints' Day</summary>
        Allerheiligen = 131072
        ''' <summary>Buß- und Bettag</summary>
        BussUndBet = 262144
        ''' <summary>Maria Empfängnis</summary>
        MariaEmp = 524288
        ''' <summary>1. Weihnachtstag / Christmas Day</summary>
        Weihnacht1 = 1048576
        ''' <summary>2. Weihnachtstag / Boxing Day</summary>
        Weihnacht2 = 2097152
        ''' <summary>Reformationstag (Schweiz)</summary>
        ReformationsTagSW = 4194304
        ''' <summary>Internationaler Tag der Frau (Internationaler Weltfrauentag), 8. März, gesetzlicher Feiertag in Berlin</summary>
        FrauenTag = 8388608
    End Enum
    ''' <summary>
    ''' The German federal states
    ''' </summary>
    Public Enum KsFedCountries
        ''' <summary>
        ''' Members carry no explicit values, so they are numbered from 0 in declaration order
        ''' (Unbekannt = 0, Hamburg = 1, and so on). Inserting or reordering members changes the
        ''' integer that any stored or serialized value refers to.
        ''' </summary>
        Unbekannt
        Hamburg
        Bayern
        Berlin
        Brandenburg
        Bremen
        Hessen
        MeckVoPo
        Niedersachsen
        NordrheinWestf
        RheinlandPfalz
        Saarland
        Sachen
        SachenAnhalt
        SchleswHolst
        Thüringen
        BadenWürtenb
        ''' <summary>
        ''' The state filter treats this like Bayern, with AugsbFrieden (8 August) added.
        ''' </summary>
        BayernAugsb
    End Enum
    ''' <summary>
    ''' Returns the date of Easter Sunday for the given year
    ''' </summary>
    ''' <param name="Year"></param>
    ''' <returns></returns>
    Public Function GetEasterSunday(ByVal Year As Integer) As Date

        ' Only years 1582 to 2499 are accepted, the span covered by the per-century constant table
        ' below; any other year throws before anything is calculated.
        If Year < 1582 Or Year > 2499 Then
            Throw (New ApplicationException("Value of ""year""-parameter is out ouf range!"))
        End If

        ' B, C and D are the year's remainders modulo 19, 4 and 7. E and F combine them with the
        ' century constants G and H into the number of days Easter Sunday lies after 22 March.
        Dim B, C, D, E, F, G, H As Integer
        H = 0 : G = 0 : B = 0 : C = 0 : D = 0 : E = 0 : F = 0
        Dim Datum As Date

        ' Picks the G and H pair for the year's century. Every year that passes the range check
        ' matches exactly one case, so G and H are never left at their zero defaults.
        Select Case Year
            Case 1582 To 1699 : G = 22 : H = 2
            Case 1700 To 1799 : G = 23 : H = 3
            Case 1800 To 1899 : G = 23 : H = 4
            Case 1900 To 2099 : G = 24 : H = 5
            Case 2100 To 2199 : G = 24 : H = 6
            Case 2200 To 2299 : G = 25 : H = 0
            Case 2300 To 2399 : G = 26 : H = 1
            Case 2400 To 2499 : G = 25 : H = 1
        End Select

        ' Worked example for 2024: B = 10, C = 0, D = 1, E = (190 + 24) Mod 30 = 4, F = (0 + 4 +
        ' 24 + 5) Mod 7 = 5. So 22 + E + F = 31, which is not above 31, and the result is 31
        ' March.
        B = Year Mod 19
        C = Year Mod 4
        D = Year Mod 7
        E = (19 * B + G) Mod 30
        F = (2 * C + 4 * D + 6 * E + H) Mod 7

        ' A sum above 31 runs past the end of March, so the day moves into April as 22 + E + F -
        ' 31, which equals E + F - 9. With E = 29 and F = 6 this gives 26 April.
        If (22 + E + F) > 31 Then
            Datum = DateSerial(Year, 4, (E + F - 9))
        Else
            Datum = DateSerial(Year, 3, (22 + E + F))
        End If

        ' 26 April can only come from E = 29 and F = 6. It is replaced by 19 April, so the result
        ' never lies after 25 April.
        If (Datum.Day = 26) And (Datum.Month = 4) Then
            Datum = DateSerial(Year, 4, 19)
        End If

        ' 25 April moves back to 18 April only when E = 28 and B > 10. Other ways of reaching 25
        ' April, such as E = 29 with F = 5, keep that date.
        If ((Datum.Day = 25) And (Datum.Month = 4)) AndAlso ((E = 28) And (B > 10)) Then
            Datum = DateSerial(Year, 4, 18)
        End If

        Return Datum
    End Function
    ''' <summary>
    ''' Return the date for the given holiday
    ''' </summary>
    ''' <param name="Year">The year for which the holiday date should be returned</param>
    ''' <param name="Holiday">The holiday for which the date should be returned</param>
    ''' <returns></returns>
    Public Function GetHoliday(ByVal Year As Integer, ByVal Holiday As KsHolidayType) As Date
        'Determines the holiday

        If Year < 1582 Or Year > 2499 Then
            ' The range is checked here too because GetHoliday can be called directly. For these
            ' years GetEasterSunday would raise the same exception.
            Throw (New ApplicationException("Value of ""year""-parameter is out ouf range!"))
        End If

        ' Easter Sunday is computed up front for every request, even for fixed-date holidays. The
        ' movable feasts below are fixed day offsets from it.
        Dim Sunday As Date = GetEasterSunday(Year)
        Dim myDate As Date
        Dim z As Integer
        Dim myDate2 As Date
        Dim z2 As Integer

        Select Case Holiday
            Case KsHolidayType.Unbekannt ' Unbekannt
                ' Unbekannt returns today's day and month in the requested year. If today is 29
                ' February and Year is not a leap year, the Date constructor throws.
                Return (New Date(Year, Now.Month, Now.Day))
            Case KsHolidayType.Neujahr ' Neujahr
                Return (New Date(Year, 1, 1))
            Case KsHolidayType.Hl3Koenige ' Hl. 3 Könige
                Return (New Date(Year, 1, 6))
            Case KsHolidayType.Rosenmontag ' Rosenmontag
                ' 48 days before Easter Sunday is the Monday before Ash Wednesday. With Easter on
                ' 31 March 2024 this gives 12 February.
                Return (Sunday.AddDays(-48))
            Case KsHolidayType.FrauenTag ' Internationaler Frauentag
                Return (New Date(Year, 3, 8))
            Case KsHolidayType.Karfreitag ' Karfreitag
                Return (Sunday.AddDays(-2))
            Case KsHolidayType.OsterSo ' Ostersonntag
                Return (Sunday)
            Case KsHolidayType.OsterMo ' Ostermontag
                Return (Sunday.AddDays(1))
            Case KsHolidayType.ErsterMai ' 1. Mai
                Return (New Date(Year, 5, 1))
            Case KsHolidayType.Himmelfahrt ' Christi Himmelfahrt
                ' Easter + 39 is a Thursday. With Easter on 31 March 2024 it falls on 9 May; Whit
                ' Sunday and Whit Monday follow at +49 and +50.
                Return (Sunday.AddDays(39))
            Case KsHolidayType.PfingstSo ' Pfingstsonntag
                Return (Sunday.AddDays(49))
            Case KsHolidayType.PfingstMo ' Pfingstmontag
                Return (Sunday.AddDays(50))
            Case KsHolidayType.FronLeichnam ' Fronleichnam
                ' Corpus Christi is Easter + 60, also a Thursday. For Easter on 31 March 2024 this
                ' is 30 May.
                Return (Sunday.AddDays(60))
            Case KsHolidayType.Bundesfeier ' Bundesfeiertag (Schweiz) * Bundesfeier
                Return (New Date(Year, 8, 1))
            Case KsHolidayType.AugsbFrieden ' Friedensfest (nur in Augsburg)* Verfassungstag (Berlin)
                Return (New Date(Year, 8, 8))
            Case KsHolidayType.MariaHimmel ' Mariä Himmelfahrt
                Return (New Date(Year, 8, 15))
            Case KsHolidayType.DeutEinheit ' Tag der Deutschen Einheit
                ' The result depends on the year: 17 June for 1954 to 1989, 3 October from 1990
                ' on. Years 1582 to 1953 throw, which is why IsHoliday skips this type before
                ' 1954.
                Select Case Year
                    Case 1954 To 1989
                        Return (New Date(Year, 6, 17))
                    Case Is > 1989
                        Return (New Date(Year, 10, 3))
                    Case Else
                        Throw (New ApplicationException("Year out of range for ""Tag der deutschen Einheit""!"))
                End Select
            Case KsHolidayType.NationalFeier ' Nationalfeiertag (Österreich)
                Return (New Date(Year, 10, 26))
            Case KsHolidayType.ReformationsTagDE ' Reformationstag
                Return (New Date(Year, 10, 31))
            Case KsHolidayType.ReformationsTagSW ' Reformationstag (Schweiz)
                ' Days 1 to 7 of November always contain exactly one Sunday (Weekday = 1 with a
                ' Sunday-based week), so the loop always returns the first Sunday. For 2024, 1
                ' November is a Friday and the result is 3 November.
                For z = 1 To 7
                    myDate = New Date(Year, 11, z)
                    If Weekday(myDate, FirstDayOfWeek.Sunday) = 1 Then
                        Return (myDate)
                    End If
                Next z
            Case KsHolidayType.Allerheiligen ' Allerheiligen
                Return (New Date(Year, 11, 1))
            Case KsHolidayType.BussUndBet ' Buß- und Bettag
                ' Finds the first Wednesday (Weekday = 4) among 2 to 8 November and adds two
                ' weeks, giving the Wednesday between 16 and 22 November. For 2024 the first such
                ' Wednesday is 6 November and the result is 20 November.
                For z2 = 2 To 8
                    myDate2 = New Date(Year, 11, z2)
                    If Weekday(myDate2, FirstDayOfWeek.Sunday) = 4 Then
                        Return (myDate2.AddDays(14))
                    End If
                Next z2
            Case KsHolidayType.MariaEmp  ' Maria Empfängnis
                Return (New Date(Year, 12, 8))
            Case KsHolidayType.Weihnacht1  ' 1. Weihnachtstag
                Return (New Date(Year, 12, 25))
            Case KsHolidayType.Weihnacht2  ' 2. Weihnachtstag
                Return (New Date(Year, 12, 26))
            ' Only single members are matched, so a combined flags value such as Neujahr Or
            ' Hl3Koenige (3) lands here and throws.
            Case Else
                Throw (New ApplicationException("Value of ""Holiday""-parameter not valid"))
        End Select

    End Function
    ''' <summary>
    ''' Check the given Date for holiday
    ''' </summary>
    ''' <param name="CheckDate">The date to check</param>
    ''' <returns>The KsHolidays.KsHolidayType value for the given date</returns>
    Public Function IsHoliday(ByVal CheckDate As Date) As KsHolidayType

        If CheckDate.Year < 1582 Or CheckDate.Year > 2499 Then
            Throw (New ApplicationException("Value of ""CheckDate""-parameter is out ouf range!"))
        End If
        ' Drops the time of day. GetHoliday returns midnight dates, so the equality test below
        ' would fail for any date carrying a time.
        CheckDate = CheckDate.Date

        ' Iterate over all enum values
        For Each feiertag As Integer In [Enum].GetValues(GetType(KsHolidays.KsHolidayType))
            ' Skips Unbekannt, whose GetHoliday result is today's day and month and would
            ' otherwise match, and DeutEinheit before 1954, which has no date in those years.
            If feiertag > 0 AndAlso Not (feiertag = KsHolidayType.DeutEinheit AndAlso CheckDate.Year < 1954) Then
                ' Enum.GetValues yields the values in ascending order and the first match returns,
                ' so when two holidays share a date the lower flag wins. For example, when Easter
                ' falls on 23 March, Ascension Day lands on 1 May and ErsterMai (64) is returned
                ' instead of Himmelfahrt (128). Each GetHoliday call recomputes Easter Sunday.
                If CheckDate = GetHoliday(CheckDate.Year, CType(feiertag, KsHolidayType)) Then
                    Return CType(feiertag, KsHolidayType)
                End If
            End If
        Next

        ' Unbekannt (0) doubles as the "no holiday" result.
        Return KsHolidayType.Unbekannt

    End Function
    '''<summary>
    ''' Check the given date for holiday of a given federal state
    ''' </summary>
    ''' <param name="CheckDate">The date to check</param>
    ''' <param name="Bundesland">The state to check</param>
    ''' <returns></returns>
    Public Function IsHoliday(ByVal CheckDate As Date, ByVal Bundesland As KsFedCountries) As KsHolidayType

        ' Only the single holiday picked by the one-argument overload is filtered. A second
        ' holiday on the same date is not seen here, except through the Berlin Frauentag check
        ' below.
        Dim feiert = IsHoliday(CheckDate)

        If feiert = KsHolidayType.Unbekannt Then Return feiert

        Select Case feiert

            ' These holidays are returned for every state, including Unbekannt, without consulting
            ' Bundesland.
            Case KsHolidayType.Neujahr, KsHolidayType.Karfreitag, KsHolidayType.OsterMo, KsHolidayType.ErsterMai, KsHolidayType.Himmelfahrt, KsHolidayType.PfingstMo, KsHolidayType.DeutEinheit, KsHolidayType.Weihnacht1, KsHolidayType.Weihnacht2
                Return feiert

            Case Else
                ' 31 October 2017 counts for every state. In other years Reformationstag passes
                ' only for the states whose lists below include it.
                If feiert = KsHolidayType.ReformationsTagDE And CheckDate.Date = #10/31/2017# Then Return KsHolidayType.ReformationsTagDE

                ' Each state case returns the holiday only if it appears in that state's list, and
                ' Unbekannt otherwise. Types such as Bundesfeier, NationalFeier, Rosenmontag or
                ' ReformationsTagSW appear in no state list.
                Select Case Bundesland

                    Case KsFedCountries.BadenWürtenb
                        Select Case feiert
                            Case KsHolidayType.Hl3Koenige, KsHolidayType.FronLeichnam, KsHolidayType.Allerheiligen
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Bayern
                        Select Case feiert
                            Case KsHolidayType.Hl3Koenige, KsHolidayType.FronLeichnam, KsHolidayType.MariaHimmel, KsHolidayType.Allerheiligen
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.BayernAugsb
                        Select Case feiert
                            ' AugsbFrieden is accepted only for this state value.
                            Case KsHolidayType.Hl3Koenige, KsHolidayType.FronLeichnam, KsHolidayType.MariaHimmel, KsHolidayType.Allerheiligen, KsHolidayType.AugsbFrieden
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Berlin
                        Select Case feiert
                            ' Frauentag counts in Berlin only from 2019 on; 8 March in earlier
                            ' years returns Unbekannt.
                            Case KsHolidayType.FrauenTag
                                If CheckDate.Year < 2019 Then Return KsHolidayType.Unbekannt
                                Return feiert
                            Case Else
                                ' Catches 8 March when a lower-valued holiday matched first. When
                                ' Easter Sunday is 25 April, Rosenmontag (4) falls on 8 March and
                                ' hides FrauenTag from the one-argument check.
                                If CheckDate.Year >= 2019 AndAlso CheckDate.Date = GetHoliday(CheckDate.Year, KsHolidayType.FrauenTag) Then Return KsHolidayType.FrauenTag
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Brandenburg
                        Select Case feiert
                            ' Brandenburg also keeps Easter Sunday and Whit Sunday, which no other
                            ' state list includes.
                            Case KsHolidayType.OsterSo, KsHolidayType.PfingstSo, KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Bremen
                        Select Case feiert
                            Case KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Hamburg
                        Select Case feiert
                            Case KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Hessen
                        Select Case feiert
                            Case KsHolidayType.FronLeichnam
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.MeckVoPo
                        Select Case feiert
                            Case KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Niedersachsen
                        Select Case feiert
                            Case KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.NordrheinWestf
                        Select Case feiert
                            Case KsHolidayType.FronLeichnam, KsHolidayType.Allerheiligen
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.RheinlandPfalz
                        Select Case feiert
                            Case KsHolidayType.FronLeichnam, KsHolidayType.Allerheiligen
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Saarland
                        Select Case feiert
                            Case KsHolidayType.FronLeichnam, KsHolidayType.MariaHimmel, KsHolidayType.Allerheiligen
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Sachen
                        Select Case feiert
                            ' Buß- und Bettag is accepted only for this state.
                            Case KsHolidayType.ReformationsTagDE, KsHolidayType.BussUndBet
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.SachenAnhalt
                        Select Case feiert
                            Case KsHolidayType.Hl3Koenige, KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.SchleswHolst
                        Select Case feiert
                            Case KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    Case KsFedCountries.Thüringen
                        Select Case feiert
                            Case KsHolidayType.ReformationsTagDE
                                Return feiert
                            Case Else
                                Return KsHolidayType.Unbekannt
                        End Select

                    ' Reached only for KsFedCountries.Unbekannt, the one member without its own
                    ' case. Any holiday found is therefore returned unfiltered, including the
                    ' Swiss and Austrian types.
                    Case Else
                        Return feiert
                End Select
        End Select

    End Function
End Class
