' Holds one record of Client, Fzg, Konz, Tim and TarifGebiet values and turns it into a single
' line of text and back. ToString joins 25 values with "|" in a fixed order, encodes that text as
' UTF-16 bytes and then as Base64, and FromString undoes exactly those steps, so the two field
' lists must change together. GetTimKey and FromTimKey build and read the key of TimTpID plus a
' ten-digit TimTpIDNr that the collection's TimID sort and lookup use. GetKennzFormat gives the
' normalized FzgKennz that the licence sort compares.
Imports Weltenor.Common.DataAcc.DataTransportClasses.SvrControl
Imports System.Text

Namespace SvrControl
    Public Class TmxFzgKnzTim

#Region "Class Consts"

        ''' <summary>
        ''' Separates the fields of a serialized record and the two halves of a Tim key. A text
        ''' value that itself contains "|" would shift every later field on reading, so stored
        ''' strings must not hold it.
        ''' </summary>
        Private Const cFIELDSEP As String = "|"

#End Region

#Region "Class ctor's"

        ''' <summary>
        ''' Constructor with standard values
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' constructor for using a previous stored string
        ''' </summary>
        ''' <param name="DataStr"></param>
        ''' <remarks></remarks>
        Public Sub New(ByVal DataStr As String)

            ' The Boolean result of FromString is not checked here. Fields read before any parse
            ' failure keep their new values, and the rest keep their defaults.
            FromString(DataStr)

        End Sub

#End Region

#Region "Class properties"

        ''' <summary>
        ''' Each Von/Bis pair in this class defaults to 1 Jan 1900 through 1 Jan 2100. ClientID and
        ''' TarifGebietID start at 0, while KonzNr and TimTpIDNr start at -1.
        ''' </summary>
        Private _ClientID As Integer = 0
        Private _ClientName As String = String.Empty
        Private _ClientLock As Boolean = False
        Private _ClientVon As Date = New Date(1900, 1, 1)
        Private _ClientBis As Date = New Date(2100, 1, 1)

        Private _FzgKennz As String = String.Empty
        Private _FzgLock As Boolean = False
        Private _FzgVon As Date = New Date(1900, 1, 1)
        Private _FzgBis As Date = New Date(2100, 1, 1)

        Private _KnzKonzNr As Integer = -1
        Private _KnzKonzID As String = String.Empty
        Private _KnzLock As Boolean = False
        Private _KnzVon As Date = New Date(1900, 1, 1)
        Private _KnzBis As Date = New Date(2100, 1, 1)

        Private _TimSerialNr As String = String.Empty
        Private _TimVers As String = String.Empty
        Private _TimTpId As String = String.Empty
        Private _TimTpIdNr As Integer = -1
        Private _TimVon As Date = New Date(1900, 1, 1)
        Private _TimBis As Date = New Date(2100, 1, 1)
        Private _TimLock As Boolean = False
        Private _TimTmxLock As Boolean = False
        ''' <summary>
        ''' TimCertBis is not among the values that ToString writes, so after a round trip through
        ''' text it holds its 2100 default.
        ''' </summary>
        Private _TimCrtBis As Date = New Date(2100, 1, 1)
        Private _TimCrtLock As Boolean = False
        Private _TGebName As String = String.Empty
        Private _TGebID As Integer = 0

        Public Property ClientID() As Integer
            Get
                Return _ClientID
            End Get
            Set(ByVal value As Integer)
                _ClientID = value
            End Set
        End Property

        Public Property ClientName() As String
            Get
                Return _ClientName
            End Get
            Set(ByVal value As String)
                ' Concatenating with String.Empty turns Nothing into "" before Trim, so this
                ' setter never throws on null and the field never holds Nothing. Every other text
                ' setter uses the same pattern, so all stored strings are trimmed.
                _ClientName = (String.Empty + value).Trim
            End Set
        End Property

        Public Property ClientLock() As Boolean
            Get
                Return _ClientLock
            End Get
            Set(ByVal value As Boolean)
                _ClientLock = value
            End Set
        End Property

        Public Property ClientVon() As Date
            Get
                Return _ClientVon
            End Get
            Set(ByVal value As Date)
                _ClientVon = value
            End Set
        End Property

        Public Property ClientBis() As Date
            Get
                Return _ClientBis
            End Get
            Set(ByVal value As Date)
                _ClientBis = value
            End Set
        End Property

        Public Property FzgKennz() As String
            Get
                Return _FzgKennz
            End Get
            Set(ByVal value As String)
                _FzgKennz = (String.Empty + value).Trim
            End Set
        End Property

        Public Property FzgLock() As Boolean
            Get
                Return _FzgLock
            End Get
            Set(ByVal value As Boolean)
                _FzgLock = value
            End Set
        End Property

        Public Property FzgVon() As Date
            Get
                Return _FzgVon
            End Get
            Set(ByVal value As Date)
                _FzgVon = value
            End Set
        End Property

        Public Property FzgBis() As Date
            Get
                Return _FzgBis
            End Get
            Set(ByVal value As Date)
                _FzgBis = value
            End Set
        End Property

        Public Property KonzNr() As Integer
            Get
                Return _KnzKonzNr
            End Get
            Set(ByVal value As Integer)
                _KnzKonzNr = value
            End Set
        End Property

        Public Property KonzID() As String
            Get
                Return _KnzKonzID
            End Get
            Set(ByVal value As String)
                _KnzKonzID = (String.Empty + value).Trim
            End Set
        End Property

        Public Property KonzLock() As Boolean
            Get
                Return _KnzLock
            End Get
            Set(ByVal value As Boolean)
                _KnzLock = value
            End Set
        End Property

        Public Property KonzVon() As Date
            Get
                Return _KnzVon
            End Get
            Set(ByVal value As Date)
                _KnzVon = value
            End Set
        End Property

        Public Property KonzBis() As Date
            Get
                Return _KnzBis
            End Get
            Set(ByVal value As Date)
                _KnzBis = value
            End Set
        End Property

        Public Property TimSerialNr() As String
            Get
                Return _TimSerialNr
            End Get
            Set(ByVal value As String)
                _TimSerialNr = (String.Empty + value).Trim
            End Set
        End Property

        Public Property TimVersion() As String
            Get
                Return _TimVers
            End Get
            Set(ByVal value As String)
                _TimVers = (String.Empty + value).Trim
            End Set
        End Property

        Public Property TimTpID() As String
            Get
                Return _TimTpId
            End Get
            Set(ByVal value As String)
                _TimTpId = (String.Empty + value).Trim
            End Set
        End Property

        Public Property TimTpIDNr() As Integer
            Get
                Return _TimTpIdNr
            End Get
            Set(ByVal value As Integer)
                _TimTpIdNr = value
            End Set
        End Property

        Public Property TimVon() As Date
            Get
                Return _TimVon
            End Get
            Set(ByVal value As Date)
                _TimVon = value
            End Set
        End Property

        Public Property TimBis() As Date
            Get
                Return _TimBis
            End Get
            Set(ByVal value As Date)
                _TimBis = value
            End Set
        End Property

        Public Property TimLock() As Boolean
            Get
                Return _TimLock
            End Get
            Set(ByVal value As Boolean)
                _TimLock = value
            End Set
        End Property

        Public Property TimTmxLock() As Boolean
            Get
                Return _TimTmxLock
            End Get
            Set(ByVal value As Boolean)
                _TimTmxLock = value
            End Set
        End Property

        Public Property TimCertBis() As Date
            Get
                Return _TimCrtBis
            End Get
            Set(ByVal value As Date)
                _TimCrtBis = value
            End Set
        End Property

        Public Property TimCertLock() As Boolean
            Get
                Return _TimCrtLock
            End Get
            Set(ByVal value As Boolean)
                _TimCrtLock = value
            End Set
        End Property

        Public Property TarifGebiet() As String
            Get
                Return _TGebName
            End Get
            Set(ByVal value As String)
                _TGebName = (String.Empty + value).Trim
            End Set
        End Property

        Public Property TarifGebietID() As Integer
            Get
                Return _TGebID
            End Get
            Set(ByVal value As Integer)
                _TGebID = value
            End Set
        End Property

#End Region

#Region "class methods"

        ''' <summary>
        ''' Fzg-Kennzeichen die den Anforderungen an das dt. Kennz-Format entsprechen
        ''' </summary>
        ''' <param name="Country"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function GetKennzFormat(ByVal Country As String) As String
            Dim NewKz As String

            Try
                ' The plate is reformatted only when Country is Nothing, empty, or "de" in any
                ' letter case with surrounding spaces. Any other country gets the plate
                ' upper-cased and nothing more.
                Dim CheckDeKz As Boolean = String.IsNullOrEmpty(Country) OrElse Country.Trim.ToLower.Equals("de")

                If CheckDeKz = True Then
                    Try
                        ' This is the fallback result in case the text after the dash has fewer
                        ' than two words.
                        NewKz = FzgKennz.ToUpper
                        ' Only the text before the first dash and the text between the first and
                        ' second dashes are used. A plate with no dash makes parts(1) throw, and
                        ' the inner Catch then returns the plain upper-cased plate.
                        Dim parts() As String = FzgKennz.Split("-".ToCharArray)
                        Dim cp1 As String = parts(0).Trim
                        Dim cp2 As String = String.Empty
                        Dim cp3 As String = String.Empty
                        ' The text after the dash is split on single spaces, so a run of spaces
                        ' yields empty entries that the length check skips.
                        Dim cols() As String = parts(1).Trim.Split(" ".ToCharArray)
                        For i As Integer = cols.GetLowerBound(0) To cols.GetUpperBound(0)
                            If cols(i).Trim.Length > 0 Then
                                If cp2.Length = 0 Then
                                    cp2 = cols(i).Trim
                                Else
                                    If cp3.Length = 0 Then
                                        cp3 = cols(i)
                                        ' For example, "b-ab  123" gives cp1 "b" and the tokens
                                        ' "ab", "", "123", so cp2 is "ab", cp3 is "123" and the
                                        ' result is "B - AB 123". Any words after the second one
                                        ' are dropped.
                                        NewKz = (cp1 & " - " & cp2 & " " & cp3).ToUpper
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    Catch ex As Exception
                        NewKz = FzgKennz.ToUpper
                    End Try
                Else
                    NewKz = FzgKennz.ToUpper
                End If

            Catch ex As Exception
                NewKz = FzgKennz.ToUpper
            End Try

            Return NewKz

        End Function

        ''' <summary>
        ''' return a Base64 encoded string containing all values for sending/storing
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Overrides Function ToString() As String

            ' Any exception yields an empty string. The collection writes that as an empty line,
            ' which its readers skip.
            Try
                Dim ResultStr As String = String.Empty

                ' The order here fixes the indices 0 to 24 that FromString's Select Case reads.
                ' Client values are written last even though they are declared first.
                ResultStr &= FzgKennz & cFIELDSEP
                ' Booleans are written as "1" or "0", and dates as the Int64 from Date.ToBinary,
                ' which keeps both ticks and Kind so that StrgToDate restores the exact value.
                ResultStr &= BoolToStrg(FzgLock) & cFIELDSEP
                ResultStr &= DateToStrg(FzgVon) & cFIELDSEP
                ResultStr &= DateToStrg(FzgBis) & cFIELDSEP
                '
                ResultStr &= KonzNr.ToString & cFIELDSEP
                ResultStr &= KonzID & cFIELDSEP
                ResultStr &= BoolToStrg(KonzLock) & cFIELDSEP
                ResultStr &= DateToStrg(KonzVon) & cFIELDSEP
                ResultStr &= DateToStrg(KonzBis) & cFIELDSEP
                '
                ResultStr &= TimSerialNr & cFIELDSEP
                ResultStr &= TimVersion & cFIELDSEP
                ResultStr &= TimTpID & cFIELDSEP
                ResultStr &= TimTpIDNr.ToString & cFIELDSEP
                ResultStr &= DateToStrg(TimVon) & cFIELDSEP
                ResultStr &= DateToStrg(TimBis) & cFIELDSEP
                ResultStr &= BoolToStrg(TimLock) & cFIELDSEP
                ResultStr &= BoolToStrg(TimTmxLock) & cFIELDSEP
                ResultStr &= BoolToStrg(TimCertLock) & cFIELDSEP
                '
                ResultStr &= TarifGebiet & cFIELDSEP
                ResultStr &= ClientID.ToString & cFIELDSEP
                ResultStr &= ClientName & cFIELDSEP
                ResultStr &= TarifGebietID.ToString & cFIELDSEP
                ResultStr &= BoolToStrg(ClientLock) & cFIELDSEP
                ResultStr &= DateToStrg(ClientVon) & cFIELDSEP
                ResultStr &= DateToStrg(ClientBis)

                ' Base64 uses only letters, digits, "+", "/" and "=". The result therefore
                ' contains neither "|" nor a line break, which lets the collection store one
                ' record per line.
                Return System.Convert.ToBase64String((New UnicodeEncoding).GetBytes(ResultStr))

            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        ''' <summary>
        ''' Returns False if the text is not valid Base64 or if an integer field fails
        ''' Integer.Parse; fields assigned before that point keep their new values. If there are
        ''' fewer than 25 parts, the remaining fields stay unchanged, and any extra parts are
        ''' ignored.
        ''' </summary>
        Public Function FromString(ByVal DataStr As String) As Boolean
            Try
                ' Decoding mirrors ToString: Base64 back to UTF-16 bytes, then a split on "|".
                ' Text fields then pass through the trimming setters.
                Dim DataParts() As String = (New UnicodeEncoding).GetString(System.Convert.FromBase64String(DataStr)).Split(cFIELDSEP.ToCharArray)

                For idx As Integer = 0 To DataParts.GetUpperBound(0)
                    Select Case idx
                        Case 0
                            FzgKennz = DataParts(idx)
                        Case 1
                            ' StrgToBool treats only exactly "1" as True, so any other text,
                            ' including "", reads as False.
                            FzgLock = StrgToBool(DataParts(idx))
                        Case 2
                            ' StrgToDate does not throw, so an unreadable date becomes
                            ' Date.MinValue instead of failing the whole record.
                            FzgVon = StrgToDate(DataParts(idx))
                        Case 3
                            FzgBis = StrgToDate(DataParts(idx))
                        Case 4
                            ' Integer.Parse throws on empty or non-numeric text. That leaves the
                            ' loop and makes the method return False.
                            KonzNr = Integer.Parse(DataParts(idx))
                        Case 5
                            KonzID = DataParts(idx)
                        Case 6
                            KonzLock = StrgToBool(DataParts(idx))
                        Case 7
                            KonzVon = StrgToDate(DataParts(idx))
                        Case 8
                            KonzBis = StrgToDate(DataParts(idx))
                        Case 9
                            TimSerialNr = DataParts(idx)
                        Case 10
                            TimVersion = DataParts(idx)
                        Case 11
                            TimTpID = DataParts(idx)
                        Case 12
                            TimTpIDNr = Integer.Parse(DataParts(idx))
                        Case 13
                            TimVon = StrgToDate(DataParts(idx))
                        Case 14
                            TimBis = StrgToDate(DataParts(idx))
                        Case 15
                            TimLock = StrgToBool(DataParts(idx))
                        Case 16
                            TimTmxLock = StrgToBool(DataParts(idx))
                        Case 17
                            TimCertLock = StrgToBool(DataParts(idx))
                        Case 18
                            TarifGebiet = DataParts(idx)
                        Case 19
                            ClientID = Integer.Parse(DataParts(idx))
                        Case 20
                            ClientName = DataParts(idx)
                        Case 21
                            TarifGebietID = Integer.Parse(DataParts(idx))
                        Case 22
                            ClientLock = StrgToBool(DataParts(idx))
                        Case 23
                            ClientVon = StrgToDate(DataParts(idx))
                        Case 24
                            ClientBis = StrgToDate(DataParts(idx))
                    End Select
                Next

                Return True

            Catch ex As Exception
                Return False
            End Try

        End Function

        ''' <summary>
        ''' Builds the lookup key from TimTpID and TimTpIDNr padded to ten digits. For example, "AB"
        ''' and 42 give "AB0000000042", or "AB|0000000042" when WithSep is True. A non-negative
        ''' Integer has at most ten digits, so the number part is then exactly ten characters wide,
        ''' which FromTimKey relies on when there is no separator.
        ''' </summary>
        Public Function GetTimKey(ByVal WithSep As Boolean) As String
            Try
                If WithSep Then
                    Return (TimTpID & cFIELDSEP & TimTpIDNr.ToString("0000000000"))
                Else
                    Return (TimTpID & TimTpIDNr.ToString("0000000000"))
                End If

            Catch ex As Exception
                Return String.Empty
            End Try

        End Function

        ''' <summary>
        ''' Reads a key made by GetTimKey back into TimTpID and TimTpIDNr, returning True on
        ''' success. A key shorter than ten characters makes Substring throw, and the empty Catch
        ''' then lets the function end with its default result, False.
        ''' </summary>
        Friend Function FromTimKey(ByVal TimKey As String) As Boolean
            Try
                Dim SepPos As Integer = TimKey.IndexOf(cFIELDSEP)

                If SepPos < 0 Then
                    ' Without a separator, the last ten characters are the number and everything
                    ' before them is the ID; for example, "AB0000000042" gives 42 and "AB".
                    If Integer.TryParse(TimKey.Substring((TimKey.Length - 10), 10), TimTpIDNr) Then
                        TimTpID = TimKey.Substring(0, (TimKey.Length - 10))
                        Return True
                    Else
                        Return False
                    End If

                Else
                    ' With a separator, only the first two parts are used: "AB|0000000042" gives
                    ' "AB" and 42, and any text after a second "|" is ignored.
                    Dim DataParts() As String = TimKey.Split(cFIELDSEP.ToCharArray)

                    If Integer.TryParse(DataParts(1), TimTpIDNr) Then
                        TimTpID = DataParts(0)
                        Return True
                    Else
                        Return False
                    End If

                End If

            Catch ex As Exception
            End Try

        End Function

        ''' <summary>
        ''' The exact comparison with "1" is the inverse of BoolToStrg.
        ''' </summary>
        Private Function StrgToBool(ByVal Data As String) As Boolean
            Return Data.Equals("1")
        End Function

        Private Function BoolToStrg(ByVal Value As Boolean) As String
            If Value Then Return "1" Else Return "0"
        End Function

        Private Function DateToStrg(ByVal Value As Date) As String
            Try
                Return Value.ToBinary.ToString

            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Returns Nothing, which for Date is Date.MinValue, when the text is not a valid Int64 or
        ''' not a valid binary date value.
        ''' </summary>
        Private Function StrgToDate(ByVal Value As String) As Date
            Try
                Return (Date.FromBinary(Long.Parse(Value)))

            Catch ex As Exception
                Return Nothing
            End Try

        End Function

#End Region

    End Class

End Namespace
