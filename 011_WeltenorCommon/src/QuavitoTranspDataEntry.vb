' Holds one keyed, typed data record (validity range, description, delete flag and a payload kept
' as a single string) and converts it to and from a one-line text form. The payload string is
' tagged by the setter that last wrote it (plain text, code-page-1252 text or Base64), and that
' tag decides how ToFileString encodes it and how FromFileString decodes it. ToFileString joins
' ten '|'-separated fields. AddToStream writes that line in code page 1252, and FromDataStream
' reads one line back and moves the stream past it. Objects go in through BinaryFormatter
' serialization into Base64 and come back through a binder that admits only simple value types,
' and GetDataHash hashes the line form without its delete flag.
Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary


Public Class QuavitoTranspDataEntry

#Region " Variables "

    ''' <summary>
    ''' UTF-16 encoding used for all metadata fields and for Unicode-tagged payloads in the line
    ''' form.
    ''' </summary>
    Private _uCode As System.Text.Encoding = New System.Text.UnicodeEncoding
    ''' <summary>
    ''' Code page 1252 is used both for payloads tagged Iso8859 and for turning the whole line into
    ''' bytes in AddToStream, FromDataStream and GetDataHash.
    ''' </summary>
    Private _Enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(1252)

    Private _IsDel As Boolean = False
    Private _CryptType As String = String.Empty
    ''' <summary>
    ''' Starts as "?", which is neither "B" nor "N", so DeserialAndGetObject on a fresh entry
    ''' returns Nothing with IsOk set to False.
    ''' </summary>
    Private _Encoding As String = "?"
    Private _DatatypeID As String = String.Empty
    ''' <summary>
    ''' ValidFrom and ValidUpTo default to a wide span; nothing in this class compares them against
    ''' a date or against each other.
    ''' </summary>
    Private _ValidFrom As Date = New DateTime(1900, 1, 1, 0, 0, 0, 0)
    Private _ValidUpTo As Date = New DateTime(2099, 12, 31, 0, 0, 0, 0)
    Private _Key As String = String.Empty
    Private _Description As String = String.Empty
    ''' <summary>
    ''' Tag telling how _Data is read; every Data setter rewrites it, so the last setter used
    ''' decides the encoding ToFileString writes.
    ''' </summary>
    Private _DataTextEnc As QuavitoDataTextEnc = QuavitoDataTextEnc.Unicode
    ''' <summary>
    ''' Single payload store shared by DataB64, DataUniCode and DataIso8859; all three getters
    ''' return it unchanged whatever the tag.
    ''' </summary>
    Private _Data As String = String.Empty

#End Region

#Region " Constructors, Destructors "

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Throws when FromFileString rejects the line, for example when it does not split into exactly
    ''' ten fields.
    ''' </summary>
    Public Sub New(ByVal FileDataString As String)
        Me.New()
        If Not FromFileString(FileDataString) Then Throw New ApplicationException("Datenzeichenfolge konnte nicht dekodiert werden")
    End Sub

    ''' <summary>
    ''' Reads a single line from the stream's current position; the stream must be seekable and
    ''' readable or construction throws.
    ''' </summary>
    Public Sub New(ByVal Stream As Stream)
        Me.New()
        If Not FromDataStream(Stream) Then Throw New ApplicationException("Daten konnten nicht aus dem Stream gelesen oder dekodiert werden.")
    End Sub

    Public Sub New(ByVal DataType As String, ByVal Data As String)
        Me.New()
        Me.DataTypeID = DataType
        Me.DataUniCode = Data
    End Sub

    ''' <summary>
    ''' A DataTextEncoding value outside the three enum members matches no case, leaving the payload
    ''' empty with the Unicode tag.
    ''' </summary>
    Public Sub New(ByVal DataType As String, ByVal Data As String, ByVal DataTextEncoding As QuavitoDataTextEnc)
        Me.New()
        Me.DataTypeID = DataType
        Select Case DataTextEncoding
            Case QuavitoDataTextEnc.Base64 : Me.DataB64 = Data
            Case QuavitoDataTextEnc.Iso8859 : Me.DataIso8859 = Data
            Case QuavitoDataTextEnc.Unicode : Me.DataUniCode = Data
        End Select
    End Sub

    Public Sub New(ByVal DataType As String, ByVal Data() As Byte)
        Me.New()
        Me.DataTypeID = DataType
        Me.DataBin = Data
    End Sub

    ''' <summary>
    ''' Serializes first because SerialAndSetObject writes DataTypeID with the object's full type
    ''' name; the caller's DataType replaces it only when non-empty, so passing "" or Nothing keeps
    ''' the runtime type name. A Nothing object gives Encoding "N", an empty payload and an empty
    ''' DataTypeID.
    ''' </summary>
    Public Sub New(ByVal DataType As String, ByVal Data As Object)
        Me.New()
        Dim fi As Boolean
        fi = Me.SerialAndSetObject(Data)
        If Not fi Then Throw New ApplicationException("Serialisierungsfehler")
        ' Concatenating with String.Empty turns Nothing into "", so the length test works on null
        ' input.
        fi = (String.Empty + DataType).Length > 0
        If fi Then Me.DataTypeID = DataType
    End Sub

    Public Sub New(ByVal DataType As String, ByVal Key As String, ByVal Desc As String, ByVal Data As String)
        Me.New()
        Me.DataTypeID = DataType
        Me.Key = Key
        Me.Description = Desc
        Me.DataUniCode = Data
    End Sub

    Public Sub New(ByVal DataType As String, ByVal Key As String, ByVal Desc As String, ByVal Data As String, ByVal DataTextEncoding As QuavitoDataTextEnc)
        Me.New()
        Me.DataTypeID = DataType
        Me.Key = Key
        Me.Description = Desc
        Select Case DataTextEncoding
            Case QuavitoDataTextEnc.Base64 : Me.DataB64 = Data
            Case QuavitoDataTextEnc.Iso8859 : Me.DataIso8859 = Data
            Case QuavitoDataTextEnc.Unicode : Me.DataUniCode = Data
        End Select
    End Sub

    Public Sub New(ByVal DataType As String, ByVal Key As String, ByVal Desc As String, ByVal Data() As Byte)
        Me.New()
        Me.DataTypeID = DataType
        Me.Key = Key
        Me.Description = Desc
        Me.DataBin = Data
    End Sub

    ''' <summary>
    ''' Key and Description are set before serializing and are not touched by SerialAndSetObject, so
    ''' they survive it.
    ''' </summary>
    Public Sub New(ByVal DataType As String, ByVal Key As String, ByVal Desc As String, ByVal Data As Object)
        Me.New()
        Me.Key = Key
        Me.Description = Desc
        Dim fi As Boolean
        fi = Me.SerialAndSetObject(Data)
        If Not fi Then Throw New ApplicationException("Serialisierungsfehler")
        fi = (String.Empty + DataType).Length > 0
        If fi Then Me.DataTypeID = DataType
    End Sub

    Public Sub New(ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data As String)
        Me.New()
        Me.Encoding = Enc
        Me.DataTypeID = DataType
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Me.DataUniCode = Data
    End Sub

    Public Sub New(ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data As String, ByVal DataTextEncoding As QuavitoDataTextEnc)
        Me.New()
        Me.Encoding = Enc
        Me.DataTypeID = DataType
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Select Case DataTextEncoding
            Case QuavitoDataTextEnc.Base64 : Me.DataB64 = Data
            Case QuavitoDataTextEnc.Iso8859 : Me.DataIso8859 = Data
            Case QuavitoDataTextEnc.Unicode : Me.DataUniCode = Data
        End Select
    End Sub

    Public Sub New(ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data() As Byte)
        Me.New()
        Me.Encoding = Enc
        Me.DataTypeID = DataType
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Me.DataBin = Data
    End Sub

    ''' <summary>
    ''' The Enc argument is stored first, but SerialAndSetObject then replaces Encoding with "B" (or
    ''' "N" for Nothing or on failure), so the passed value does not remain.
    ''' </summary>
    Public Sub New(ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data As Object)
        Me.New()
        Me.Encoding = Enc
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Dim fi As Boolean
        fi = Me.SerialAndSetObject(Data)
        If Not fi Then Throw New ApplicationException("Serialisierungsfehler")
        fi = (String.Empty + DataType).Length > 0
        If fi Then Me.DataTypeID = DataType
    End Sub

    Public Sub New(ByVal IsDel As Boolean, ByVal CrptTp As String, ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data As String)
        Me.New()
        Me.IsDelete = IsDel
        Me.CryptType = CrptTp
        Me.Encoding = Enc
        Me.DataTypeID = DataType
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Me.DataUniCode = Data
    End Sub

    Public Sub New(ByVal IsDel As Boolean, ByVal CrptTp As String, ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data As String, ByVal DataTextEncoding As QuavitoDataTextEnc)
        Me.New()
        Me.IsDelete = IsDel
        Me.CryptType = CrptTp
        Me.Encoding = Enc
        Me.DataTypeID = DataType
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Select Case DataTextEncoding
            Case QuavitoDataTextEnc.Base64 : Me.DataB64 = Data
            Case QuavitoDataTextEnc.Iso8859 : Me.DataIso8859 = Data
            Case QuavitoDataTextEnc.Unicode : Me.DataUniCode = Data
        End Select
    End Sub

    Public Sub New(ByVal IsDel As Boolean, ByVal CrptTp As String, ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data() As Byte)
        Me.New()
        Me.IsDelete = IsDel
        Me.CryptType = CrptTp
        Me.Encoding = Enc
        Me.DataTypeID = DataType
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Me.DataBin = Data
    End Sub

    ''' <summary>
    ''' As in the other object constructors, Encoding ends as "B" or "N" whatever Enc says; IsDelete
    ''' and CryptType keep the passed values.
    ''' </summary>
    Public Sub New(ByVal IsDel As Boolean, ByVal CrptTp As String, ByVal Enc As String, ByVal DataType As String, ByVal ValidFrom As DateTime, ByVal ValidUpTo As DateTime, ByVal Key As String, ByVal Desc As String, ByVal Data As Object)
        Me.New()
        Me.IsDelete = IsDel
        Me.CryptType = CrptTp
        Me.Encoding = Enc
        Me.ValidFrom = ValidFrom
        Me.ValidUpTo = ValidUpTo
        Me.Key = Key
        Me.Description = Desc
        Dim fi As Boolean
        fi = Me.SerialAndSetObject(Data)
        If Not fi Then Throw New ApplicationException("Serialisierungsfehler")
        fi = (String.Empty + DataType).Length > 0
        If fi Then Me.DataTypeID = DataType
    End Sub

#End Region

#Region " Properties "

    Public Property IsDelete() As Boolean
        Get
            Return _IsDel
        End Get
        Set(ByVal Value As Boolean)
            _IsDel = Value
        End Set
    End Property

    Public Property CryptType() As String
        Get
            Return _CryptType
        End Get
        Set(ByVal Value As String)
            ' Nothing becomes "" and surrounding whitespace is dropped; Encoding, DataTypeID and
            ' Key are normalized the same way, while Description keeps its whitespace.
            _CryptType = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property Encoding() As String
        Get
            Return _Encoding
        End Get
        Set(ByVal Value As String)
            _Encoding = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property DataTypeID() As String
        Get
            Return _DatatypeID
        End Get
        Set(ByVal Value As String)
            _DatatypeID = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property ValidFrom() As DateTime
        Get
            Return _ValidFrom
        End Get
        Set(ByVal Value As DateTime)
            _ValidFrom = Value
        End Set
    End Property

    Public Property ValidUpTo() As DateTime
        Get
            Return Me._ValidUpTo
        End Get
        Set(ByVal Value As DateTime)
            _ValidUpTo = Value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return _Key
        End Get
        Set(ByVal Value As String)
            _Key = (String.Empty + Value).Trim
        End Set
    End Property

    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = String.Empty + Value
        End Set
    End Property

    ''' <summary>
    ''' The numeric values are written into field 1 of the line form and read back by number, so
    ''' they must stay stable; 1 is unused.
    ''' </summary>
    Public Enum QuavitoDataTextEnc
        Unicode = 0
        Iso8859 = 2
        Base64 = 3
    End Enum

    ''' <summary>
    ''' Read-only; changed only by the Data setters and by FromFileString.
    ''' </summary>
    Public ReadOnly Property DataTextEnc() As QuavitoDataTextEnc
        Get
            Return _DataTextEnc
        End Get
    End Property

    Public Property DataB64() As String
        Get
            Return _Data
        End Get
        Set(ByVal Value As String)
            ' Decoding here only validates: invalid Base64 throws a FormatException out of the
            ' setter before _Data or the tag change. "" decodes to an empty array and is accepted.
            Convert.FromBase64String(String.Empty + Value)
            _Data = (String.Empty + Value).Trim
            _DataTextEnc = QuavitoDataTextEnc.Base64
        End Set
    End Property

    Public Property DataUniCode() As String
        Get
            Return _Data
        End Get
        Set(ByVal Value As String)
            ' Text is kept verbatim, not trimmed, and tagged Unicode, so ToFileString stores it as
            ' Base64 of its UTF-16 bytes.
            _Data = String.Empty + Value
            _DataTextEnc = QuavitoDataTextEnc.Unicode
        End Set
    End Property

    Public Property DataIso8859() As String
        Get
            Return _Data
        End Get
        Set(ByVal Value As String)
            ' Tagged Iso8859, so ToFileString converts it with code page 1252; characters outside
            ' that code page do not come back unchanged.
            _Data = String.Empty + Value
            _DataTextEnc = QuavitoDataTextEnc.Iso8859
        End Set
    End Property

    'Binary Data as Byte-Array
    Public Property DataBin() As Byte()
        Get
            'Convert String to Bin (decode Base64)
            Try
                ' Decodes _Data as Base64 whatever the tag, so text stored through DataUniCode
                ' yields bytes only if it happens to be valid Base64; otherwise an empty array is
                ' returned.
                Return Convert.FromBase64String(Me.DataB64)
            Catch ex As Exception
                Return New Byte() {}
            End Try
        End Get
        Set(ByVal Value As Byte())
            'Convert Bin to String (encode Base64)
            Try
                ' Stores through DataB64, so the tag becomes Base64; a Nothing array makes
                ' ToBase64String throw and leaves an empty payload instead.
                Me.DataB64 = Convert.ToBase64String(Value)
            Catch ex As Exception
                Me.DataB64 = String.Empty
            End Try
        End Set
    End Property

#End Region

#Region " File Sorage "

    ''' <summary>
    ''' Line form without a line end; a failure yields "".
    ''' </summary>
    Public Function ToFileString() As String
        Return ToFileString(False, False)
    End Function

    Public Function ToFileString(ByVal WithLineEnd As Boolean) As String
        Return ToFileString(WithLineEnd, False)
    End Function

    ''' <summary>
    ''' Builds ten fields separated by '|': delete flag "1" or "0", the numeric tag, seven Base64
    ''' fields (CryptType, Encoding, DataTypeID, ValidFrom, ValidUpTo, Key, Description) and the
    ''' payload. Base64 text never contains '|', which lets FromFileString split on it. A fresh
    ''' entry begins "0|0||PwA=||", because empty strings give empty fields and "?" in UTF-16 is the
    ''' bytes 3F 00.
    ''' </summary>
    Public Function ToFileString(ByVal WithLineEnd As Boolean, ByRef IsOk As Boolean) As String
        Try
            IsOk = True
            Dim ret As New Text.StringBuilder
            If _IsDel Then ret.Append("1|") Else ret.Append("0|")
            ret.Append(CInt(_DataTextEnc).ToString + "|")
            'Other Data as Base64 Unicode
            ret.Append(Convert.ToBase64String(_uCode.GetBytes(_CryptType)) + "|")
            ret.Append(Convert.ToBase64String(_uCode.GetBytes(_Encoding)) + "|")
            ret.Append(Convert.ToBase64String(_uCode.GetBytes(_DatatypeID)) + "|")
            ' ToBinary packs ticks and Kind into an Int64; its 8 bytes give a 12-character Base64
            ' field that FromFileString reads back with BitConverter.ToInt64.
            ret.Append(Convert.ToBase64String(BitConverter.GetBytes(_ValidFrom.ToBinary)) + "|")
            ret.Append(Convert.ToBase64String(BitConverter.GetBytes(_ValidUpTo.ToBinary)) + "|")
            ret.Append(Convert.ToBase64String(_uCode.GetBytes(_Key)) + "|")
            ret.Append(Convert.ToBase64String(_uCode.GetBytes(_Description)) + "|")
            'Data
            Select Case _DataTextEnc
                ' Base64-tagged payloads are already Base64 text and go in unchanged; the other
                ' tags are re-encoded so the payload field is Base64 too.
                Case QuavitoDataTextEnc.Base64 : ret.Append(_Data)
                Case QuavitoDataTextEnc.Iso8859 : ret.Append(Convert.ToBase64String(_Enc.GetBytes(_Data)))
                Case QuavitoDataTextEnc.Unicode : ret.Append(Convert.ToBase64String(_uCode.GetBytes(_Data)))
            End Select
            ' AppendLine adds Environment.NewLine, whose length FromDataStream takes to be two
            ' characters when it skips past the line.
            If WithLineEnd Then ret.AppendLine()
            Return ret.ToString
        Catch ex As Exception
            ' The success path always emits nine '|', so an empty result arises only here.
            IsOk = False
            Return String.Empty
        End Try
    End Function

    Public Function AddToStream(ByRef Stream As Stream) As Boolean
        Return Me.AddToStream(Stream, False)
    End Function

    ''' <summary>
    ''' Writes the line with its line end as code-page-1252 bytes. Unless AddAtCrntPos is True it
    ''' first seeks to the end, and a stream that cannot set Position makes it return False without
    ''' writing. Any failure in ToFileString or Write also gives False.
    ''' </summary>
    Public Function AddToStream(ByRef Stream As Stream, ByVal AddAtCrntPos As Boolean) As Boolean
        Try
            Dim ret As Boolean = True
            Dim IsOk As Boolean
            Dim b() As Byte = _Enc.GetBytes(ToFileString(True, IsOk))
            If IsOk Then
                If Not AddAtCrntPos Then
                    Try
                        Stream.Position = Stream.Length
                    Catch ex As Exception
                        IsOk = False
                        ret = False
                    End Try
                End If
                If IsOk Then Stream.Write(b, 0, b.Length)
            Else
                ret = False
            End If
            Return ret
        Catch ex2 As Exception
            Return False
        End Try
    End Function

    Public Function FromFileString(ByVal DataString As String) As Boolean
        Try
            Dim ret As Boolean = True
            ' Empty or whitespace input returns False at once, since Exit Function yields the
            ' default False.
            If (String.Empty + DataString).Trim.Length = 0 Then ret = False : Exit Function
            Dim s() As String = DataString.Split("|".ToCharArray)
            ' Exactly ten parts are required; a line with more or fewer '|' is rejected before any
            ' field changes.
            If Not s.GetLength(0) = 10 Then
                ret = False
            Else
                Dim i As Integer
                ' Fields are assigned in order straight into the backing fields, skipping setter
                ' trimming and Base64 validation; if a later field fails to decode, the exception
                ' gives False but earlier fields keep their new values.
                For i = s.GetLowerBound(0) To s.GetUpperBound(0)
                    Select Case i
                        Case 0 : Me._IsDel = s(i).Equals("1")
                        ' The tag is set here before field 9 is reached, and the payload decoding
                        ' below depends on it. A number outside the enum is accepted by CType but
                        ' then matches no case at field 9, leaving _Data as before.
                        Case 1 : _DataTextEnc = CType(CInt(s(i)), QuavitoDataTextEnc)
                        Case 2 : _CryptType = _uCode.GetString(Convert.FromBase64String(s(i)))
                        Case 3 : _Encoding = _uCode.GetString(Convert.FromBase64String(s(i)))
                        Case 4 : _DatatypeID = _uCode.GetString(Convert.FromBase64String(s(i)))
                        Case 5 : _ValidFrom = DateTime.FromBinary(BitConverter.ToInt64(Convert.FromBase64String(s(i)), 0))
                        Case 6 : _ValidUpTo = DateTime.FromBinary(BitConverter.ToInt64(Convert.FromBase64String(s(i)), 0))
                        Case 7 : Me._Key = _uCode.GetString(Convert.FromBase64String(s(i)))
                        Case 8 : Me._Description = _uCode.GetString(Convert.FromBase64String(s(i)))
                        Case 9
                            Select Case _DataTextEnc
                                ' A Base64-tagged payload is kept as text without checking that it
                                ' decodes.
                                Case QuavitoDataTextEnc.Base64 : _Data = s(i)
                                Case QuavitoDataTextEnc.Iso8859 : _Data = _Enc.GetString(Convert.FromBase64String(s(i)))
                                Case QuavitoDataTextEnc.Unicode : _Data = _uCode.GetString(Convert.FromBase64String(s(i)))
                            End Select
                    End Select
                Next
            End If
            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires a seekable, readable stream; otherwise returns False without reading.
    ''' </summary>
    Public Function FromDataStream(ByRef Stream As Stream) As Boolean
        Try
            Dim ret As Boolean = True
            If Not Stream.CanSeek Or Not Stream.CanRead Then ret = False : Exit Function
            Dim pos As Long = Stream.Position
            ' StreamReader reads ahead in blocks, so after ReadLine the stream position is
            ' wherever buffering stopped; the position is therefore recomputed from the saved
            ' start.
            Dim sr As New System.IO.StreamReader(Stream, _Enc)
            ' Concatenating turns end of stream (Nothing) into "", which FromFileString rejects.
            Dim x As String = String.Empty + sr.ReadLine
            Dim fi As Boolean
            fi = Me.FromFileString(x)
            If fi Then
                ' A line written by ToFileString holds only digits, Base64 characters and '|', so
                ' its character count equals its byte count in code page 1252, and adding 2 skips
                ' the line end. Example: a 120-character line read at position 0 leaves Position
                ' at 122, or at Length if 122 would pass the end.
                If pos + x.Length + 2 > Stream.Length Then
                    Stream.Position = Stream.Length
                Else
                    Stream.Position = pos + x.Length + 2
                End If
            Else
                ' After a failed parse the position stays where the reader's buffering left it.
                ret = False
            End If
            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region " Data Hash "

    ''' <summary>
    ''' Hashes the line form without line end using SHA-1 and returns the hash Base64-encoded; every
    ''' field, including both dates and the tag, affects the result.
    ''' </summary>
    Public Function GetDataHash() As String
        Try
            Dim IsOk As Boolean = False
            Dim dta As String = ToFileString(False, IsOk)
            ' Substring from index 1 drops the delete flag character, so marking an entry deleted
            ' does not change its hash. An empty string from a failed ToFileString makes Substring
            ' throw, which is caught and gives "".
            Dim bdta() As Byte = _Enc.GetBytes(dta.Substring(1, dta.Length - 1))
            If IsOk Then
                Dim Hash As Byte() = New Security.Cryptography.SHA1Managed().ComputeHash(bdta)
                Return Convert.ToBase64String(Hash)
            End If
            Return String.Empty
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

#End Region

#Region " Serialisation "

    ''' <summary>
    ''' "N" marks a null object and "B" a BinaryFormatter payload; DeserialAndGetObject branches on
    ''' these two values. On success DataTypeID holds the runtime type's full name and the payload
    ''' holds the serialized bytes as Base64.
    ''' </summary>
    Public Function SerialAndSetObject(ByVal DataObj As Object) As Boolean
        Try
            Dim ret As Boolean = True
            If DataObj Is Nothing Then
                Me.Encoding = "N"
                Me.DataB64 = String.Empty
                Me.DataTypeID = String.Empty
            Else
                Dim bf As New BinaryFormatter
                Dim ser As IO.MemoryStream = New IO.MemoryStream
                Me.Encoding = "B"
                Me.DataTypeID = DataObj.GetType.FullName
                bf.Serialize(ser, DataObj)
                Me.DataBin = ser.ToArray
            End If
            Return ret
        Catch ex As Exception
            ' On failure the entry is reset to the null-object state, so any earlier payload is
            ' replaced even though False is returned.
            Me.Encoding = "N"
            Me.DataB64 = String.Empty
            Me.DataTypeID = String.Empty
            Return False
        End Try
    End Function

    Public Function DeserialAndGetObject() As Object
        ' The False literal goes into a ByRef parameter, so the status is discarded and Nothing is
        ' returned both for a null object and for any failure.
        Return DeserialAndGetObject(False)
    End Function

    Public Function DeserialAndGetObject(ByRef IsOk As Boolean) As Object
        Try
            IsOk = True
            Dim ret As Object = Nothing
            ' ToUpper makes the check ignore case, so "b" and "n" are accepted too.
            If Me.Encoding.ToUpper.Equals("B") Then
                Dim bf As New BinaryFormatter
                ' The binder limits which types the formatter may create; any other type in the
                ' data throws and ends as Nothing with IsOk False.
                bf.Binder = New TranspDataBinder()
                Dim ser As IO.MemoryStream = New IO.MemoryStream(Me.DataBin)
                ser.Position = 0
                ret = bf.Deserialize(ser)
                IsOk = True
            Else
                ' "N" means a null object was stored, so Nothing with IsOk True is a success; any
                ' other Encoding value is reported as failure.
                If Me.Encoding.ToUpper.Equals("N") Then
                    IsOk = True
                Else
                    IsOk = False
                End If
            End If
            Return ret
        Catch ex As Exception
            IsOk = False
            Return Nothing
        End Try
    End Function

    'no caller stores a class in an entry: only simple values (primitives, String, Date, Decimal, TimeSpan) may be created from its data
    Private NotInheritable Class TranspDataBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal asmName As String, ByVal tpName As String) As Type
            ' Only the type name is used and the assembly name is ignored; Type.GetType without an
            ' assembly-qualified name looks in the calling assembly and mscorlib, and with
            ' throwOnError False returns Nothing when the name does not resolve.
            Dim tp As Type = Type.GetType(tpName, False)
            ' IsPrimitive covers Boolean, Char, the integer and floating types, IntPtr and
            ' UIntPtr; String, Date, Decimal and TimeSpan are listed separately because they are
            ' not primitive.
            If tp IsNot Nothing AndAlso (tp.IsPrimitive OrElse tp Is GetType(String) OrElse tp Is GetType(Date) OrElse tp Is GetType(Decimal) OrElse tp Is GetType(TimeSpan)) Then Return tp
            ' Every other name, including unresolved ones, stops deserialization; the exception
            ' reaches the Catch in DeserialAndGetObject.
            Throw New System.Runtime.Serialization.SerializationException("Unexpected type: " & tpName)
        End Function
    End Class

#End Region

End Class
