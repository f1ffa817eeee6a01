' Keeps application settings as name/value strings in memory and stores them in a line-based text
' file in one of three layouts, chosen by the header line: plain "Name = Value" lines, the same
' lines each passed through KsSvrCrypt.EncryptData with a key derived from the password, or lines
' whose Base64 names and values are joined by "|". Derived classes move data between their own
' fields and the dictionary through SetValue and GetValue. WriteData calls SetAppData before
' writing, and ReadData calls GetAppData after parsing, so those overrides decide what is stored.
' The _ClearData flag is shared by the encoders and the file code. It must therefore match between
' the SetValue calls and the write, and ReadData sets it before the GetValue calls that follow.
' FirstValue, LastValue and NextValue walk the dictionary in its enumeration order through one
' shared index.
Imports System.IO
Imports System.Text
Imports System.Globalization
Imports System.Security.Cryptography
Imports ObleZa.Common.Server.Security

''' <summary>
''' Derived classes implement GetAppData and SetAppData and call the protected SetValue and GetValue
''' from them.
''' </summary>
Public MustInherit Class KsAppSettingBase
    
#Region "Konstanten"
    'INFO: Name="Value";
    Protected Const cCLEARSEP As String = "="
    'INFO: Name|BaseData;
    Protected Const cB64SEP As String = "|"
    ''' <summary>
    ''' Header line for clear text. Its Base64 form (from UTF-8 bytes) is the header for Base64
    ''' mode.
    ''' </summary>
    Protected Const cINDICATOR As String = "<ClearView>"
    ''' <summary>
    ''' Header that makes ReadData decrypt every data line.
    ''' </summary>
    Protected Const cCRYPT As String = "<Crypt>"
    
#End Region
    
#Region "Parameter"

    ''' <summary>
    ''' Holds the stored form of each entry. In Base64 mode the keys are also Base64, so lookups
    ''' must encode the name first.
    ''' </summary>
    Private _Dict As New Dictionary(Of String, String)
    ''' <summary>
    ''' Index into _Dict's enumeration order, used by the pointer functions. A value of -1 means no
    ''' current entry.
    ''' </summary>
    Private _DictPointer As Integer = -1
    ''' <summary>
    ''' Selects clear-text or Base64 encoding in SetValue and GetValue. ReadData overwrites it from
    ''' a plain or Base64 header.
    ''' </summary>
    Private _ClearData As Boolean = True
    Private _fileName As String = String.Empty
    Private _PassWord As String = String.Empty
    ''' <summary>
    ''' Fixed culture, so numbers use a comma as decimal separator whatever the machine's locale
    ''' (1.5 is stored as "1,5").
    ''' </summary>
    Private _CI As CultureInfo = CultureInfo.GetCultureInfo("de-DE")

#End Region

    ''' <summary>
    ''' Called by ReadData only after the header and all lines parsed. Its result becomes ReadData's
    ''' result.
    ''' </summary>
    Public MustOverride Function GetAppData As Boolean
    ''' <summary>
    ''' Called first by WriteData. False skips writing, and the file is left untouched.
    ''' </summary>
    Public MustOverride Function SetAppData As Boolean

#Region "Konstruktor"
    Protected Sub New(ByVal FileName As String)
        Me.FileName = FileName
    End Sub

    Protected Sub New(ByVal FileName As String, ByVal PassWrd As String)
        Me.FileName = FileName
        Me.PassWord = PassWrd
    End Sub
#End Region

#Region " Properties "

#Region " FileName "

    Public Property FileName() As String
        Get
            Return _fileName
        End Get
        Set(ByVal value As String)
            ' Concatenating with an empty string turns Nothing into "" before trimming, so the
            ' property never holds Nothing.
            _fileName = (String.Empty & value).Trim
        End Set
    End Property
#End Region

    Public Property ClearData() As Boolean
        Get
            ' Reports clear text only when no password is set. WriteData and ReadData read the
            ' field directly, not this property.
            Return _ClearData _
                   And String.IsNullOrEmpty(Me.PassWord)
        End Get
        Set(ByVal Value As Boolean)
            _ClearData = Value
        End Set
    End Property

    Public Property PassWord() As String
        Get
            Return _PassWord
        End Get
        Set(ByVal value As String)
            ' Same Nothing-to-empty and trim rule as FileName. A non-empty password makes
            ' WriteData encrypt clear-text lines.
            _PassWord = (String.Empty & value).Trim
        End Set
    End Property

#End Region

#Region " Public "

#Region " FileExits "
    Public Function FileExits() As Boolean
        Try
            ' FileInfo throws on an empty or malformed path. The Catch turns that into False.
            Dim FI As New FileInfo(Me.FileName)

            Return FI.Exists
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region

#Region " WriteData "
    Public Function WriteData() As Boolean
        Dim retVal As Boolean = False
        Dim FS As FileStream = Nothing
        Try
            ' The derived class must fill _Dict here before anything is written.
            If SetAppData() Then
                'get U-key Hash
                Dim HashProvider As New SHA1Managed
                Dim UTF8 As New UnicodeEncoding
                ' Hashes the UTF-16 bytes of the password, giving 20 bytes.
                Dim Hash() As Byte = HashProvider.ComputeHash(UTF8.GetBytes(Me.PassWord))
                'Byte-Array muss immer 256 bit lang sein(32 Byte)
                Dim SymK() As Byte = New Byte(31) {}
                Hash.CopyTo(SymK, 0)
                ' Fills the 32-byte key with hash bytes 0..19, then repeats hash bytes 0..11 at
                ' positions 20..31.
                Array.Copy(Hash, 0, SymK, 20, 12)
                Dim fi As New FileInfo(Me.FileName)
                ' Creates a missing target folder so FileStream does not fail.
                If Not fi.Exists Then
                    If Not fi.Directory.Exists Then
                        fi.Directory.Create()
                    End If
                End If
                ' FileMode.Create truncates an existing file, so a failure after this point can
                ' leave it partly written.
                FS = New FileStream(Me.FileName, FileMode.Create)
                Dim sw As New StreamWriter(FS, New UTF8Encoding)
                Dim bCrypt As Boolean = (Me.PassWord.Length > 0)
                ' Writes cCRYPT for clear text with a password, cINDICATOR for clear text without
                ' one, and the Base64 of cINDICATOR in Base64 mode. In Base64 mode the password is
                ' not applied.
                If _ClearData Then
                    If bCrypt Then
                        sw.WriteLine(cCRYPT)
                    Else
                        sw.WriteLine(cINDICATOR)
                    End If
                Else : sw.WriteLine(Convert.ToBase64String(New UTF8Encoding().GetBytes(cINDICATOR)))
                End If
                Dim Value As String = String.Empty
                For Each pair As KeyValuePair(Of String, String) In _Dict
                    If _ClearData Then
                        ' Spaces around "=" are removed again by the Trim calls in ReadData.
                        Value = pair.Key & " = " & pair.Value
                        If bCrypt Then
                            ' Encrypts the UTF-16 bytes of the whole line and writes it as Base64,
                            ' so the separator is hidden inside the ciphertext.
                            Value = Convert.ToBase64String(KsSvrCrypt.EncryptData(New UnicodeEncoding().GetBytes(Value), SymK))
                        End If
                        sw.WriteLine(Value)
                    Else
                        ' Name and value are already Base64 from SetValue and are written
                        ' unchanged.
                        sw.WriteLine(pair.Key & cB64SEP & pair.Value)
                    End If
                Next
                sw.Flush()
                ' Closing the writer also closes FS. The guarded Close and Dispose in Finally then
                ' only matter when an exception skipped this.
                sw.Close()
                sw.Dispose()
                retVal = True
            End If
        Catch ex As Exception
            retVal = False
        Finally
            ' Each cleanup call has its own Try, so an error while closing cannot replace retVal.
            If FS IsNot Nothing Then
                Try
                    If FS.CanWrite Then FS.Flush()
                    FS.Close()
                Catch ex As Exception
                End Try
                Try
                    FS.Dispose()
                Catch
                End Try
                FS = Nothing
            End If
        End Try
        Return retVal
    End Function
#End Region

#Region " ReadData "
    Public Function ReadData() As Boolean
        Dim success As Boolean = True
        Dim FS As FileStream = Nothing
        Try
            ' A missing file returns False without touching _Dict or calling GetAppData.
            If Not FileExits() Then Return False
            FS = New FileStream(Me.FileName, FileMode.Open)
            Dim sr As New StreamReader(FS, New UTF8Encoding)
            Dim line As String = String.Empty
            Dim firstLine As String = Nothing
            Dim bCrypt As Boolean = False
            'Schlüssel erzeugen
            Dim HashProvider As New SHA1Managed
            Dim UTF8 As New UnicodeEncoding
            ' Derives the key the same way as WriteData, so the same password yields the same 32
            ' bytes.
            Dim Hash() As Byte = HashProvider.ComputeHash(UTF8.GetBytes(Me.PassWord))
            'Byte-Array muss immer 256 bit lang sein(32 Byte)
            Dim SymK() As Byte = New Byte(31) {}
            Hash.CopyTo(SymK, 0)
            Array.Copy(Hash, 0, SymK, 20, 12)
            ' Reads until the first line that is neither empty nor a comment, or until end of
            ' file. That line alone decides the format.
            Do
                firstLine = sr.ReadLine()
                If Not String.IsNullOrEmpty(firstLine) Then
                    'Kommentarzeilen überlesen
                    Dim tmpString As String = firstLine.Trim.ToLower
                    ' Lines starting with "'" or "rem " (case-insensitive) are comments, both here
                    ' and in the data loop.
                    If Not (tmpString.StartsWith("'") _
                            Or tmpString.StartsWith("rem ")) Then
                        'Version ermitteln
                        line = firstLine.Trim
                        ' The plain header switches to clear text even if _ClearData was False
                        ' before.
                        If line.Equals(cINDICATOR) Then
                            _ClearData = True
                        ElseIf line.Equals(cCRYPT) Then
                            ' Only bCrypt is set here. _ClearData keeps its current value and then
                            ' picks the separator.
                            bCrypt = True
                        ElseIf cINDICATOR.Equals(New UTF8Encoding().GetString(Convert.FromBase64String(line))) Then
                            ' A line that is not valid Base64 makes FromBase64String throw, and
                            ' ReadData then returns False.
                            _ClearData = False
                        Else
                            ' An unknown header still ends the loop, because line is now
                            ' non-empty.
                            success = False
                        End If
                    End If
                End If
            Loop Until ((firstLine Is Nothing) Or line.Length > 0)
            ' _Dict is cleared only for a recognised header. A bad file leaves earlier data in
            ' place.
            If (line.Length > 0 And success) Then
                'Base-Data
                _Dict.Clear()
                Dim Name As String = String.Empty
                Dim Value As String = String.Empty
                Dim Sep As String = String.Empty
                ' Clear text splits on "=", Base64 mode on "|".
                If _ClearData Then Sep = cCLEARSEP Else Sep = cB64SEP
                Do
                    Name = String.Empty
                    Value = String.Empty
                    firstLine = sr.ReadLine()
                    If Not String.IsNullOrEmpty(firstLine) Then
                        'Kommentarzeilen überlesen
                        Dim tmpString As String = firstLine.Trim.ToLower
                        If Not (tmpString.StartsWith("'") _
                                Or tmpString.StartsWith("rem ")) Then
                            tmpString = firstLine.Trim
                            If bCrypt Then
                                ' Reverses WriteData: Base64 decode, decrypt with SymK, then
                                ' decode as UTF-16.
                                tmpString = New UnicodeEncoding().GetString(KsSvrCrypt.DecryptData(Convert.FromBase64String(tmpString), SymK))
                            End If
                            ' A line without the separator yields one element. value_pair(1) then
                            ' throws, and ReadData returns False.
                            Dim value_pair() As String = tmpString.Trim.Split(Sep.ToCharArray)
                            ' A repeated name does not fail; the last occurrence in the file wins.
                            If _Dict.ContainsKey(value_pair(0).Trim) Then
                                _Dict.Item(value_pair(0).Trim) = value_pair(1).Trim
                            Else:
                                _Dict.Add(value_pair(0).Trim, value_pair(1).Trim)
                            End If
                        End If
                    End If
                Loop Until ((firstLine Is Nothing))
            End If
            sr.Close()
            sr.Dispose()
            ' GetAppData runs only when every line parsed, so derived classes see a complete
            ' dictionary.
            If success Then success = GetAppData()
            Return success
        Catch ex As Exception
            Return False
        Finally
            If FS IsNot Nothing Then
                Try
                    If FS.CanWrite Then FS.Flush()
                    FS.Close()
                Catch ex As Exception
                End Try
                Try
                    FS.Dispose()
                Catch
                End Try
                FS = Nothing
            End If
        End Try
    End Function
#End Region

#End Region

#Region " Protected "

#Region " Setzen "

    Protected Function SetValue(ByVal ValueName As String, ByVal Value As Object) As Boolean
        Dim success As Boolean = True
        Try
            Dim sValue As String = String.Empty
            ' Clear text rejects names containing "=", CR or LF, because those would break the
            ' line format on reading.
            If _ClearData Then
                'Wert und ValueName prüfen
                success = (Not (ValueName.IndexOf(cCLEARSEP) > -1 _
                                Or ValueName.IndexOf(vbLf) > -1 _
                                Or ValueName.IndexOf(vbCr) > -1))
                If Not success Then Return success
                Dim tp As Boolean = True
                ' tp is True, so each Case matches when its TypeOf test is True. The first
                ' matching type wins.
                Select Case True
                    Case tp = (TypeOf Value Is Integer)
                        ' Numbers use de-DE format, e.g. 1234.5 as a Double becomes "1234,5".
                        sValue = CInt(Value).ToString(_CI)
                    Case tp = (TypeOf Value Is Single)
                        sValue = CSng(Value).ToString(_CI)
                    Case tp = (TypeOf Value Is Double)
                        sValue = CDbl(Value).ToString(_CI)
                    Case tp = (TypeOf Value Is Decimal)
                        sValue = CDec(Value).ToString(_CI)
                    Case tp = (TypeOf Value Is Date)
                        sValue = CDate(Value).ToString(_CI)
                    Case tp = (TypeOf Value Is String)
                        sValue = CStr(Value)
                        ' String values obey the same "=", CR and LF rule as names. A rejected
                        ' value leaves the dictionary unchanged.
                        success = (Not (sValue.IndexOf(cCLEARSEP) > -1 _
                                        Or sValue.IndexOf(vbLf) > -1 _
                                        Or sValue.IndexOf(vbCr) > -1))
                        If Not success Then sValue = String.Empty
                    Case tp = (TypeOf Value Is Boolean)
                        ' Booleans are stored as "1" or "0". GetValue treats only "1" as True.
                        If CBool(Value) Then
                            sValue = "1"
                        Else : sValue = "0"
                        End If

                    Case Else
                        ' Any other type goes through BinaryFormatter. Its Base64 has "=" replaced
                        ' by "_", so it cannot collide with the separator.
                        sValue = SerializeData(Value, success)
                        If Not success Then sValue = String.Empty
                End Select
            Else
                'base64 encode   
                ValueName = Convert.ToBase64String(New UnicodeEncoding().GetBytes(ValueName))
                ' In this mode the name is Base64 of UTF-16 bytes, and values are Base64 of their
                ' binary form.
                Dim tp As Boolean = True
                Select Case True
                    Case tp = (TypeOf Value Is Integer)
                        ' Stores the raw Integer bytes. On a little-endian machine 42 becomes
                        ' bytes 2A 00 00 00, written as "KgAAAA==".
                        sValue = Convert.ToBase64String(BitConverter.GetBytes(CInt(Value)))
                    Case tp = (TypeOf Value Is Single)
                        sValue = Convert.ToBase64String(BitConverter.GetBytes(CSng(Value)))
                    Case tp = (TypeOf Value Is Double)
                        sValue = Convert.ToBase64String(BitConverter.GetBytes(CDbl(Value)))
                    Case tp = (TypeOf Value Is Decimal)
                        ' Decimal is stored as its de-DE text in ASCII bytes, not as binary.
                        sValue = Convert.ToBase64String(New ASCIIEncoding().GetBytes(CDec(Value).ToString(_CI)))

                    Case tp = (TypeOf Value Is DateTime)
                        ' DateTime.ToBinary keeps the Kind together with the ticks, so FromBinary
                        ' can restore both.
                        sValue = Convert.ToBase64String(BitConverter.GetBytes(CDate(Value).ToBinary))
                    Case tp = (TypeOf Value Is String)
                        sValue = Convert.ToBase64String(New UnicodeEncoding().GetBytes(CStr(Value)))

                    Case tp = (TypeOf Value Is Boolean)
                        ' A Boolean becomes a single byte before Base64.
                        sValue = Convert.ToBase64String(BitConverter.GetBytes(CBool(Value)))

                    Case Else
                        sValue = SerializeData(Value, success)
                        If Not success Then sValue = String.Empty
                End Select
            End If
            ' Only a successful encoding adds or replaces the entry. On failure the previous value
            ' for the name stays.
            If success Then
                If _Dict.ContainsKey(ValueName) Then
                    _Dict.Item(ValueName) = sValue
                Else:
                    _Dict.Add(ValueName, sValue)
                End If
            End If
        Catch ex As Exception
            success = False
        End Try
        Return success
    End Function

#End Region

#Region " Holen "

    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Integer) As Boolean
        ' Boxing the caller's value makes its runtime type select the matching branch in the
        ' Object overload. If the name is missing or parsing fails, the box is unchanged and the
        ' caller keeps its value.
        Dim tmpValue As Object = Value
        Dim retVal As Boolean = GetValue(ValueName, tmpValue)
        Value = CInt(tmpValue)
        Return retVal
    End Function

    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Single) As Boolean
        Dim tmpValue As Object = Value
        Dim retVal As Boolean = GetValue(ValueName, tmpValue)
        Value = CSng(tmpValue)
        Return retVal
    End Function

    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Double) As Boolean
        Dim tmpValue As Object = Value
        Dim retVal As Boolean = GetValue(ValueName, tmpValue)
        Value = CDbl(tmpValue)
        Return retVal
    End Function

    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Decimal) As Boolean
        Dim tmpValue As Object = Value
        Dim retVal As Boolean = GetValue(ValueName, tmpValue)
        Value = CDec(tmpValue)
        Return retVal
    End Function

    Protected Function GetValue(ByVal ValueName As String, ByRef Value As DateTime) As Boolean
        Dim tmpValue As Object = Value
        Dim retVal As Boolean = GetValue(ValueName, tmpValue)
        Value = CDate(tmpValue)
        Return retVal
    End Function

    Protected Function GetValue(ByVal ValueName As String, ByRef Value As String) As Boolean
        ' A Nothing string is replaced by "", so the TypeOf String branch matches instead of
        ' deserialisation. Value is assigned only on success.
        Dim tmpValue As Object = If(Value, String.Empty)
        Dim retVal As Boolean = GetValue(ValueName, tmpValue)
        If retVal Then Value = CStr(tmpValue)
        Return retVal
    End Function

    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Boolean) As Boolean
        Dim tmpValue As Object = Value
        Dim retVal As Boolean = GetValue(ValueName, tmpValue)
        Value = CBool(tmpValue)
        Return retVal
    End Function

    ''' <summary>
    ''' Decodes the stored string according to the runtime type of Value on entry and the current
    ''' _ClearData. A missing name or a parse error returns False.
    ''' </summary>
    Protected Function GetValue(ByVal ValueName As String, ByRef Value As Object) As Boolean
        Dim retval As Boolean = True
        Try
            Dim sValue As String = String.Empty
            If _ClearData Then
                retval = _Dict.ContainsKey(ValueName)
                If retval Then
                    sValue = _Dict.Item(ValueName)
                    Dim tp As Boolean = True
                    Select Case True
                        Case tp = (TypeOf Value Is Integer)
                            ' Parsing uses de-DE, so "1,5" reads back as 1.5, matching what
                            ' SetValue wrote.
                            Value = Integer.Parse(sValue, _CI)
                        Case tp = (TypeOf Value Is Single)
                            Value = Single.Parse(sValue, _CI)
                        Case tp = (TypeOf Value Is Double)
                            Value = Double.Parse(sValue, _CI)
                        Case tp = (TypeOf Value Is Decimal)
                            Value = Decimal.Parse(sValue, _CI)

                        Case tp = (TypeOf Value Is Date)
                            Value = DateTime.Parse(sValue, _CI)
                        Case tp = (TypeOf Value Is String)
                            Value = sValue

                        Case tp = (TypeOf Value Is Boolean)
                            ' Any stored text other than "1" gives False.
                            Value = sValue.Equals("1")

                        Case Else
                            ' Covers serialized objects and any Value whose type is not listed. On
                            ' failure Value becomes Nothing and retval becomes False.
                            Value = DeSerializeData(sValue, retval)
                    End Select
                End If
            Else
                ' Encodes the name the same way SetValue did, so the key matches the stored one.
                ValueName = Convert.ToBase64String(New UnicodeEncoding().GetBytes(ValueName))
                retval = _Dict.ContainsKey(ValueName)
                If retval Then
                    sValue = _Dict.Item(ValueName)
                    Dim tp As Boolean = True
                    Select Case True
                        Case tp = (TypeOf Value Is Integer)
                            Value = BitConverter.ToInt32(Convert.FromBase64String(sValue), 0)
                        Case tp = (TypeOf Value Is Single)
                            Value = BitConverter.ToSingle(Convert.FromBase64String(sValue), 0)
                        Case tp = (TypeOf Value Is Double)
                            Value = BitConverter.ToDouble(Convert.FromBase64String(sValue), 0)
                        Case tp = (TypeOf Value Is Decimal)
                            Value = Decimal.Parse(New ASCIIEncoding().GetString(Convert.FromBase64String(sValue)), _CI)

                        Case tp = (TypeOf Value Is Date)
                            Value = DateTime.FromBinary(BitConverter.ToInt64(Convert.FromBase64String(sValue), 0))
                        Case tp = (TypeOf Value Is String)
                            Value = New UnicodeEncoding().GetString(Convert.FromBase64String(sValue))

                        Case tp = (TypeOf Value Is Boolean)
                            Value = BitConverter.ToBoolean(Convert.FromBase64String(sValue), 0)

                        Case Else
                            Value = DeSerializeData(sValue, retval)
                    End Select
                End If
            End If
        Catch ex As Exception
            retval = False
        End Try
        Return retval
    End Function

#End Region

#Region "ValuePointer"
    ''' <summary>
    ''' Returns the entry at enumeration index 0 and sets the pointer to 0. An empty dictionary
    ''' makes ElementAt throw, which gives an empty pair and a pointer of -1.
    ''' </summary>
    Protected Function FirstValue() As KeyValuePair(Of String, Object)
        Try
            Dim ValueName As String = _Dict.Keys.ElementAt(0)
            ' The key is decoded back to the plain name because GetAnyValue encodes it again in
            ' GetValue.
            If Not _ClearData Then ValueName = New UnicodeEncoding().GetString(Convert.FromBase64String(ValueName))
            Dim tmpValue As New Object
            If GetAnyValue(ValueName, tmpValue) Then
                FirstValue = New KeyValuePair(Of String, Object)(ValueName, tmpValue)
                _DictPointer = 0
            Else
                FirstValue = New KeyValuePair(Of String, Object)
                _DictPointer = -1
            End If
        Catch ex As Exception
            _DictPointer = -1
            Return New KeyValuePair(Of String, Object)
        End Try
    End Function

    Protected Function LastValue() As KeyValuePair(Of String, Object)
        Try
            ' Same as FirstValue, but for the entry at Count - 1. The pointer is left at that
            ' index.
            Dim ValueName As String = _Dict.Keys.ElementAt(_Dict.Count - 1)
            If Not _ClearData Then ValueName = New UnicodeEncoding().GetString(Convert.FromBase64String(ValueName))
            Dim tmpValue As New Object
            If GetAnyValue(ValueName, tmpValue) Then
                LastValue = New KeyValuePair(Of String, Object)(ValueName, tmpValue)
                _DictPointer = _Dict.Count - 1
            Else
                LastValue = New KeyValuePair(Of String, Object)
                _DictPointer = -1
            End If
        Catch ex As Exception
            _DictPointer = -1
            Return New KeyValuePair(Of String, Object)
        End Try
    End Function
    Protected Function NextValue() As KeyValuePair(Of String, Object)
        Try
            ' At or past the last index, returns an empty pair without moving the pointer. From -1
            ' it advances to index 0, e.g. the first call after a failed FirstValue.
            If _DictPointer >= _Dict.Count - 1 Then Return New KeyValuePair(Of String, Object)
            _DictPointer += 1
            Dim ValueName As String = _Dict.Keys.ElementAt(_DictPointer)
            If Not _ClearData Then ValueName = New UnicodeEncoding().GetString(Convert.FromBase64String(ValueName))
            Dim tmpValue As New Object
            If GetAnyValue(ValueName, tmpValue) Then
                NextValue = New KeyValuePair(Of String, Object)(ValueName, tmpValue)
            Else
                NextValue = New KeyValuePair(Of String, Object)
                _DictPointer = -1
            End If
        Catch ex As Exception
            _DictPointer = -1
            Return New KeyValuePair(Of String, Object)
        End Try
    End Function
    Protected Property ValuePointer() As Integer
        Get
            Return _DictPointer
        End Get
        Set(ByVal value As Integer)
            ' Clamps into -1..Count-1. With 5 entries, setting 9 gives 4 and setting -3 gives -1.
            ' With no entries, every value gives -1.
            Select Case True
                Case value < 0 : _DictPointer = -1
                Case value >= _Dict.Count - 1 : _DictPointer = _Dict.Count - 1
                Case Else : _DictPointer = value
            End Select
        End Set
    End Property
#End Region

#End Region

#Region " Private "

#Region " Serialisierung "

    ''' <summary>
    ''' First tries deserialisation by passing a plain Object. If that fails, retries with a String
    ''' so the raw stored text comes back.
    ''' </summary>
    Private Function GetAnyValue(ByVal ValueName As String, ByRef Value As Object) As Boolean
        Value = New Object
        If GetValue(ValueName, Value) Then Return True
        Value = String.Empty
        Return GetValue(ValueName, Value)
    End Function

    Private Function SerializeData(ByVal Value As Object, ByRef IsOk As Boolean) As String
        Dim retVal As String
        Try
            Dim FM As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            Dim MS As New MemoryStream()
            FM.Serialize(MS, Value)
            ' Base64 padding "=" becomes "_". The standard Base64 alphabet has no "_", so
            ' DeSerializeData can restore it exactly.
            retVal = Convert.ToBase64String(MS.ToArray()).Replace("=", "_")
            IsOk = True
        Catch ex As Exception
            IsOk = False
            retVal = String.Empty
        End Try
        Return retVal
    End Function
    Private Function DeSerializeData(ByVal Data As String, ByRef IsOk As Boolean) As Object
        Dim retVal As Object
        Try
            Dim FM As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter()
            ' Undoes the "_" substitution before decoding. Invalid Base64 or data the formatter
            ' cannot read sets IsOk to False.
            Dim MS As New MemoryStream(Convert.FromBase64String(Data.Replace("_", "=")))
            MS.Position = 0
            retVal = FM.Deserialize(MS)
            IsOk = True
        Catch ex As Exception
            IsOk = False
            retVal = Nothing
        End Try
        Return retVal
    End Function

#End Region

#End Region

End Class
