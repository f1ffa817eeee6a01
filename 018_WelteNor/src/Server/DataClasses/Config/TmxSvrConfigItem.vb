' Holds one configuration entry as a path, a name and a raw text value, and converts it to and
' from a text line of the form path.name: value. The base class parses such a line in
' FromFileString by splitting at the first colon and then at the last dot before it, and writes it
' back in ToFileString. The setters normalise names, paths and values when entries are built in
' code. TmxSvrConfigItemVar adds typed views that convert the raw value on each read and write.
' The stored string is the only state, so each typed getter can throw when the text does not fit
' its type.
Imports System.Globalization

Namespace Server.DataClasses.Config

#Region "--CONFIG Item--"

    ''' <summary>
    ''' Base entry holding path, name and raw value as trimmed strings; the path is dot-separated
    ''' and is empty for an entry at the root.
    ''' </summary>
    <Serializable()>
    Public Class TmxSvrConfigItemBase

        'Basic Config item class
        'Note:
        'Not for direct creating a config item
        'Member of collaction (only)

        Private _FileLine As String = String.Empty
        ''' <summary>
        ''' Name part after the last dot; when set through the ItemName setter it never contains a
        ''' dot.
        ''' </summary>
        Private _ItemName As String = String.Empty
        Private _ItemValue As String = String.Empty
        ''' <summary>
        ''' Dot-separated path without the name; empty for a root entry.
        ''' </summary>
        Private _ItemPath As String = String.Empty

        Public Sub New()
            MyBase.New()
        End Sub

        'path.name:value
        Public Sub New(ByVal xFileLine As String)
            MyBase.New()
            _FileLine = ("" & xFileLine).Trim
            FromFileString(xFileLine)
        End Sub


        ''' <summary>
        ''' Builds a root entry: the path stays empty, and name and value pass through the
        ''' normalising setters.
        ''' </summary>
        Public Sub New(ByVal xName As String, _
                       ByVal xValue As String)
            MyBase.New()
            ItemName = xName
            ItemRawValue = xValue
        End Sub

        ''' <summary>
        ''' Each part goes through its setter, so a trailing dot on the path and any dots in the
        ''' name are removed.
        ''' </summary>
        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal xValue As String)
            MyBase.New()
            ItemName = xName
            ItemPath = xPath
            ItemRawValue = xValue
        End Sub

        Public Property ItemName() As String
            Get
                Return _ItemName
            End Get
            Set(ByVal value As String)
                ' Normalises the name in this order: trim, drop one leading dot, drop one trailing
                ' colon, trim again, then delete every remaining dot. Example: ' .db.port: '
                ' becomes '.db.port:', then 'db.port:', then 'db.port', then 'dbport'.
                _ItemName = ("" & value).Trim
                If _ItemName.StartsWith(".") Then
                    _ItemName = _ItemName.Substring(1, _ItemName.Length - 1)
                End If
                If _ItemName.EndsWith(":") Then
                    _ItemName = _ItemName.Substring(0, _ItemName.Length - 1)
                End If
                _ItemName = _ItemName.Trim
                ' Keeping the separator out of the name means a line written by ToFileString
                ' splits back at the same last dot.
                If _ItemName.IndexOf(".") > -1 Then
                    _ItemName = _ItemName.Replace(".", "")
                End If
            End Set
        End Property

        Public Property ItemPath() As String
            Get
                Return _ItemPath
            End Get
            Set(ByVal value As String)
                ' Trims and strips only one trailing dot: 'svr.db.' gives 'svr.db', but 'svr..'
                ' gives 'svr.', which is why ToFileString and GetItemRawName check for a remaining
                ' dot.
                _ItemPath = ("" & value).Trim
                If _ItemPath.EndsWith(".") Then _ItemPath = _ItemPath.Substring(0, _ItemPath.Length - 1)
            End Set
        End Property

        Public Property ItemRawValue() As String
            Get
                Return _ItemValue
            End Get
            Set(ByVal value As String)
                ' Nothing becomes an empty string, so the raw value is never Nothing.
                _ItemValue = ("" & value).Trim
            End Set
        End Property

        '============================================================================
        'New sub ' from a string
        '============================================================================
        Public Function FromFileString(ByVal Data As String) As Boolean
            Try
                ' Nothing is turned into an empty string before trimming, so the length checks
                ' below never see Nothing.
                Data = ("" & Data).Trim
                '1. "rem"
                ' Min 3 chars
                ' 1 or more spaces before ":" comes not in consideration
                If Data.Length < 3 Then Return False 'Returns an empty line
                ' Lines starting with an apostrophe, and lines whose first word is exactly
                ' lowercase 'rem', return False. 'remote: 1' is still parsed because its fourth
                ' character is not white space. The check is case-sensitive, so 'REM a: 1' is
                ' parsed as an entry named 'REM a'.
                If Data.Length > 2 Then
                    'Remark
                    If Data.Substring(0, 1) = "'" Then Return False
                    If Data.Substring(0, 3) = "rem" AndAlso (Data.Length = 3 OrElse Char.IsWhiteSpace(Data.Chars(3))) Then Return False
                End If
                ' The first colon ends the key, so the value may contain more colons: 'a.b: 1:2'
                ' gives value '1:2'.
                Dim _MyP As Integer = Data.IndexOf(":")
                If _MyP < 0 Then Return False
                Dim PathCmp As String = Data.Substring(0, _MyP).Trim
                ' The last dot splits the key into path and name: 'svr.db.port: 5000' gives path
                ' 'svr.db', name 'port' and value '5000'. 'a..b: 1' gives path 'a.', which keeps
                ' its trailing dot.
                Dim _MyLst As Integer = PathCmp.LastIndexOf(".")
                If _MyLst < 0 Then
                    'Root row component
                    _ItemPath = String.Empty
                    ' Fields are written directly, so the setter rules are not applied here; ': x'
                    ' gives an empty name and still returns True.
                    _ItemName = PathCmp
                Else
                    'Path.Name = Value
                    _ItemPath = PathCmp.Substring(0, _MyLst)
                    _ItemName = PathCmp.Substring(_MyLst + 1, PathCmp.Length - (_MyLst + 1))
                End If
                _ItemValue = Data.Substring(_MyP + 1, Data.Length - (_MyP + 1)).Trim
                Return True
            Catch ex As Exception
                ' Any exception while parsing is reported as False instead of being thrown.
                Return False
            End Try
        End Function


        '============================================================================
        '============================================================================
        Public Function ToFileString(Optional ByRef IsOk As Boolean = False) As String
            Try
                Dim O As String = String.Empty
                ' A line without a name cannot be read back, so it is rejected; the catch below
                ' turns this into IsOk = False and an empty string.
                If _ItemName.Length = 0 Then Throw New ArgumentException("An itemname with zero length is not allowed", """_itemName""")
                ' A path that still ends in a dot is joined without adding another one, so path
                ' 'a.' and name 'b' give 'a.b' rather than 'a..b'.
                If _ItemPath.EndsWith(".") Then
                    O = _ItemPath & _ItemName
                Else
                    If _ItemPath.Length > 0 Then
                        O = _ItemPath & "." & _ItemName
                    Else
                        O = _ItemName
                    End If
                End If
                ' FromFileString trims the single space after the colon away again, so
                ' 'svr.db.port: 5000' reads back as the same path, name and value.
                O = O & ": " & _ItemValue
                IsOk = True
                Return O
            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function


        Public Function GetItemPathItems() As String()
            Try
                ' An empty path gives an empty array, not the one empty element that Split would
                ' return.
                If _ItemPath.Length = 0 Then Return New String() {}
                ' 'svr.db' gives {'svr', 'db'}; a trailing dot kept in the path gives a final
                ' empty element.
                Return _ItemPath.Split(".".ToCharArray)
            Catch ex As Exception
                Return New String() {}
            End Try
        End Function


        ''' <summary>
        ''' Returns the key as ToFileString writes it, without the value and without rejecting an
        ''' empty name.
        ''' </summary>
        Public Function GetItemRawName() As String
            '---------------------------------------------------------------------------
            Try
                Dim R As String = String.Empty
                If _ItemPath.EndsWith(".") Then
                    R = _ItemPath & _ItemName
                Else
                    If _ItemPath.Length > 0 Then
                        R = _ItemPath & "." & _ItemName
                    Else
                        R = _ItemName
                    End If
                End If
                Return R
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

    End Class


    '============================================================================
    '----------------------------------------------------------------------------
    '============================================================================
    <Serializable()>
    Public Class TmxSvrConfigItemVar
        Inherits TmxSvrConfigItemBase

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal xFileLine As String)
            'For DUMMY ROWS
            MyBase.New(xFileLine)
        End Sub

        ''' <summary>
        ''' The typed constructors set path and name through the base setters and store the value as
        ''' text through the matching Value property; only that text is kept.
        ''' </summary>
        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal Value As String)
            MyBase.New()
            ItemPath = xPath
            ItemName = xName
            ValueString = Value
        End Sub


        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal Value As Long)
            MyBase.New()
            ItemPath = xPath
            ItemName = xName
            ValueInt64 = Value
        End Sub

        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal Value As Integer)
            MyBase.New()
            ItemPath = xPath
            ItemName = xName
            ValueInt32 = Value
        End Sub


        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal Value As Decimal)
            MyBase.New()
            ItemPath = xPath
            ItemName = xName
            ValueDecimal = Value
        End Sub


        ''' <summary>
        ''' IsDateTime picks the stored format: True keeps the time as dd.MM.yyyy HH:mm:ss, False
        ''' keeps only dd.MM.yyyy.
        ''' </summary>
        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal Value As Date, _
                       ByVal IsDateTime As Boolean)
            MyBase.New()
            ItemPath = xPath
            ItemName = xName
            If IsDateTime Then
                ValueDateTime = Value
            Else
                ValueDate = Value
            End If
        End Sub


        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal Value As Boolean)
            MyBase.New()
            ItemPath = xPath
            ItemName = xName
            ValueBoolean = Value
        End Sub


        Public Sub New(ByVal xPath As String, _
                       ByVal xName As String, _
                       ByVal Value() As Byte)
            MyBase.New()
            ItemPath = xPath
            ItemName = xName
            ValueBinary = Value
        End Sub

        Public Property ValueBoolean() As Boolean
            Get
                Try
                    ' Boolean.Parse accepts 'True' or 'False' in any letter case. Any other text
                    ' is tried as an Int32, where 0 is False and every other number is True. So
                    ' '2' reads True, and 'yes' throws FormatException.
                    Return Boolean.Parse(ItemRawValue)
                Catch ex As FormatException
                    Try
                        Return (Int32.Parse(ItemRawValue) <> 0)
                    Catch ex2 As Exception
                        Throw New FormatException("Can't parse to boolean value", ex)
                    End Try
                Catch ex As Exception
                    Throw ex
                End Try
            End Get
            Set(ByVal Value As Boolean)
                ' Writes Boolean.TrueString or Boolean.FalseString, which Boolean.Parse reads
                ' back.
                If Value Then ItemRawValue = Boolean.TrueString Else ItemRawValue = Boolean.FalseString
            End Set
        End Property

        '-----------------------
        Public Property ValueInt32() As Int32
            Get
                Try
                    ' Decimal text is tried first with the current culture, then hexadecimal
                    ' digits without a prefix. So '10' reads 10, '1A' reads 26, 'FFFFFFFF' reads
                    ' -1, and '0x1A' throws.
                    Return Int32.Parse(ItemRawValue)
                Catch ex1 As Exception
                    Try
                        Return Int32.Parse(ItemRawValue, System.Globalization.NumberStyles.AllowHexSpecifier)
                    Catch ex2 As Exception
                        Throw ex2
                    End Try
                End Try
            End Get
            Set(ByVal Value As Int32)
                ItemRawValue = Value.ToString()
            End Set
        End Property

        '-----------------------
        Public Property ValueInt64() As Int64
            Get
                Try
                    ' Same two-step parse as ValueInt32 in the 64-bit range; here 'FFFFFFFF' reads
                    ' 4294967295.
                    Return Int64.Parse(ItemRawValue)
                Catch ex As Exception
                    Try
                        Return Int64.Parse(ItemRawValue, System.Globalization.NumberStyles.AllowHexSpecifier)
                    Catch ex2 As Exception
                        Throw ex2
                    End Try
                End Try
            End Get
            Set(ByVal Value As Int64)
                ItemRawValue = Value.ToString()
            End Set
        End Property

        '-----------------------
        '------------------------------
        Public Property ValueDecimal() As Decimal
            Get
                ' The invariant culture is used on both sides, so the dot stays the decimal
                ' separator whatever the machine culture: 1.5 is stored and read as '1.5'.
                Return Decimal.Parse(ItemRawValue, CultureInfo.InvariantCulture)
            End Get
            Set(ByVal Value As Decimal)
                ItemRawValue = Value.ToString(CultureInfo.InvariantCulture)
            End Set
        End Property

        '-----------------------
        '----------------------------------
        Public Property ValueDate() As Date
            Get
                ' Parsed as ValueDateTime parses it: first the dd.MM.yyyy form the setter writes,
                ' independent of the current culture, and otherwise the current culture.
                Return ValueDateTime.Date
            End Get
            Set(ByVal Value As Date)
                ' Drops the time of day before formatting, so only day, month and four-digit year
                ' are stored.
                ItemRawValue = Value.Date.ToString("dd.MM.yyyy")
            End Set
        End Property


        '-----------------------
        '----------------------------------
        Public Property ValueDateTime() As Date
            Get
                Dim D As Date
                ' The two exact formats match what the ValueDate and ValueDateTime setters write.
                ' Other text falls back to Date.Parse with the current culture, which throws
                ' FormatException when it cannot read it.
                If Date.TryParseExact(ItemRawValue, New String() {"dd.MM.yyyy HH:mm:ss", "dd.MM.yyyy"}, CultureInfo.InvariantCulture, DateTimeStyles.None, D) Then Return D
                Return Date.Parse(ItemRawValue)
            End Get
            Set(ByVal Value As Date)
                ' Stores day, month, year and 24-hour time to the second; fractions of a second
                ' are lost.
                ItemRawValue = Value.ToString("dd.MM.yyyy HH:mm:ss")
            End Set
        End Property


        '-----------------------
        Public Property ValueString() As String
            Get
                Return ItemRawValue
            End Get
            Set(ByVal Value As String)
                ItemRawValue = Value
            End Set
        End Property


        'Element values are stored in base64
        Public Property ValueBinary() As Byte()
            Get
                ' Text that is not valid Base64 throws FormatException.
                Return Convert.FromBase64String(ItemRawValue)
            End Get
            Set(ByVal Value As Byte())
                ItemRawValue = Convert.ToBase64String(Value)
            End Set
        End Property

    End Class


#End Region
End Namespace
