' Packs a user name, encryption settings, a server key, an optional request id and a list of typed
' Base64 records into a line-based text block between <TSSC> and </TSSC>, and parses such blocks
' back. There are two layouts: a positional one, written by default, and a keyed one marked by a
' FormatVers line; FromContentString looks for that line to choose the matching parser. When both
' user name and password are set, the test phrase and the data line go through EncryptData with a
' key derived from the password. The reader decrypts the test phrase first and decodes the data
' only when it matches. The receiver must therefore hold UserPwd and the same CryptTest before
' parsing, while the user name, crypt flag and server key are taken from the content;
' MakeDataClone and FromDataClone carry the same settings and records as one Base64 string.
Imports System.Security.Cryptography
Imports System.Text
Imports ObleZa.Common.Server.Security

Namespace CommonTransp

''' <summary>
''' Instances keep state between calls: settings given through constructors or properties drive the
''' writers. The parsers overwrite UserName, ServerKey, the crypt flag, the request id and the
''' record collection in place, so one instance reflects the last content parsed.
''' </summary>
Public Class KSSimpleContent

    ''' <summary>
    ''' Exposed both through the instance property HttpContentType and the shared HttpContentTypeS.
    ''' </summary>
    Private Const cHTTPTYPE As String = "x-application/KsSimpelInhV01"

    ''' <summary>
    ''' Default test phrase: writers encrypt it when CryptTest is empty, and readers compare against
    ''' it when their own CryptTest is empty, so both ends fall back to the same value.
    ''' </summary>
    Private Const cCRYPTTEST As String = "wzie893uuew06623"
    ''' <summary>
    ''' A CryptType equal to this name, or empty, selects the KsSvrCrypt path; any other value goes
    ''' to the overridable Custom methods. It is also the initial CryptType and what MakeDataClone
    ''' writes when CryptType is empty.
    ''' </summary>
    Private Const cCRPTSTANDARD As String = "cstandard"

    ''' <summary>
    ''' The positional parsers ignore lines before the start marker, and the full parsers stop at
    ''' the end marker, so text outside one block is not read.
    ''' </summary>
    Private Const cSTARTTOKKEN As String = "<TSSC>"
    Private Const cENDTOKKEN As String = "</TSSC>"

    ' Version 1.1.0.0 expansion - adds
    ' Version add
    Private Const cFMTVERS As String = "FormatVers="
    ''' <summary>
    ''' Written after FormatVers= as Base64 of its UTF-16 bytes; a reader switches to the keyed
    ''' parser only when the decoded text equals this exactly, so content carrying any other version
    ''' string is parsed as the positional layout.
    ''' </summary>
    Private Const cFMTENTR As String = "1.1.0.0"  ' current version
    ' id add
    Private Const cREQID As String = "REQSTID="
    ' Nr. add
    Private Const cUSERNAME As String = "UserName="
    ''' <summary>
    ''' Key prefixes of the keyed layout; the keyed parsers test them with StartsWith in a fixed
    ''' order, so no prefix may begin with another one.
    ''' </summary>
    Private Const cCRYPT As String = "IsCrypt="
    Private Const cCRYPTTYPE As String = "CryptType="
    Private Const cCRYPTENTRYTEST As String = "CryptTest="
    Private Const cSVRKEY As String = "ServerKey="

    ''' <summary>
    ''' In the keyed layout this marker follows the header; the full keyed parser takes later
    ''' unrecognised non-empty lines as the data line, and the header-only parser stops here.
    ''' </summary>
    Private Const cDATASTART As String = "<DATA>"

    Public Sub New()
        ' standard constructor with no parameter
    End Sub

    Public Sub New(ByVal xUserName As String)
        ' constructor with user name
        UserName = xUserName
    End Sub

    Public Sub New(ByVal xUserName As String, ByVal xUserPwd As String)
        ' constructor with user name and passwort
        ' the userpwd is also the private key for 
        ' authentification //betriebene Verschlüsselung und Entschlüsselung
        ' Encryption and decryption
        UserName = xUserName
        UserPwd = xUserPwd
    End Sub

    Public Sub New(ByVal xUserName As String, ByVal xUserPwd As String, ByVal xCryptionType As String)
        ' constructor with user name and passwort and cryption type
        ' the userpwd is also the private key for 
        ' authentification //betriebene Verschlüsselung und Entschlüsselung
        ' Encryption and decryption
        UserName = xUserName
        UserPwd = xUserPwd
        CryptType = xCryptionType
    End Sub

    Public Sub New(ByVal xUserName As String, ByVal xUserPwd As String, ByVal xCryptionType As String, ByVal xCrytionTest As String)
        ' Version 1.1.0.0 expansion - adds -constructor with user name and passwort and cryption type
        ' the userpwd is also the private key for 
        ' authentification //betriebene Verschlüsselung und Entschlüsselung
        ' Encryption and decryption
        UserName = xUserName
        UserPwd = xUserPwd
        CryptType = xCryptionType
        CryptTest = xCrytionTest
    End Sub

    ''' <summary>
    ''' Credentials, cipher type and test phrase are set before parsing, which matters because the
    ''' parsers decrypt with UserPwd, CryptType and CryptTest as they stand; the Boolean result of
    ''' FromContentString is discarded here, so DecryptError and DataCount show the outcome.
    ''' </summary>
    Public Sub New(ByVal xUserName As String, ByVal xUserPwd As String, ByVal xCryptionType As String, ByVal xCrytionTest As String, ByVal ContentData As String)
        ' Version 1.1.0.0 expansion - adds -constructor with user name and passwort and cryption type
        ' the userpwd is also the private key for 
        ' authentification //betriebene Verschlüsselung und Entschlüsselung
        ' Encryption and decryption
        UserName = xUserName
        UserPwd = xUserPwd
        CryptType = xCryptionType
        CryptTest = xCrytionTest
        FromContentString(ContentData)
    End Sub

    Public ReadOnly Property HttpContentType() As String
        Get
            Return cHTTPTYPE
        End Get
    End Property

    Public Property CryptType() As String
        Get
            Return _CrptType
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the field never holds Nothing; the other string setters follow the same pattern, and
            ' the Length checks elsewhere rely on it.
            _CrptType = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property CryptTest() As String
        Get
            Return _CryptTest
        End Get
        Set(ByVal value As String)
            _CryptTest = (String.Empty & value).Trim()
        End Set
    End Property

    Public ReadOnly Property IsCrypted() As Boolean
        Get
            ' _IsCrypted starts empty and the parsers set it to the received flag text, so this is
            ' False before any parse and True only when the content carried exactly 1.
            Return (_IsCrypted.Equals("1"))
        End Get
    End Property

    Public Property ServerKey() As String
        Get
            Return _ServerKey
        End Get
        Set(ByVal value As String)
            _ServerKey = (String.Empty & value).Trim
        End Set
    End Property


    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property UserPwd() As String
        Get
            Return _UserPwd
        End Get
        Set(ByVal value As String)
            _UserPwd = (String.Empty & value).Trim()
        End Set
    End Property

    Public Property RequestID() As String
        ' Version 1.1.0.0 expansion - adds
        Get
            Return _RequestID
        End Get
        Set(ByVal value As String)
            ' Unlike the other string setters this one does not trim, so surrounding spaces
            ' survive the Base64 round trip in the REQSTID line.
            _RequestID = (String.Empty & value)
        End Set
    End Property

    Public Property RequestIDNr() As Integer
        ' Version 1.1.0.0 expansion - adds
        Get
            Return _RequestIDNR
        End Get
        Set(ByVal value As Integer)
            ' Any negative number collapses to -1, the value MakeIDDataLine treats as no number;
            ' for example 5 is kept and -7 becomes -1.
            If value < 0 Then
                _RequestIDNR = -1
            Else
                _RequestIDNR = value
            End If
        End Set
    End Property

    Public ReadOnly Property DecryptError() As Boolean
        Get
            ' Set True by the full parsers when unencrypted content arrives while UserPwd is set,
            ' or when the decrypted test phrase does not match; the encrypted path resets it to
            ' False first, while a successful unencrypted parse leaves its previous value.
            Return _DecryptError
        End Get
    End Property

    Public Function DataAdd(ByVal Data As KSSimpleContentDataset) As Boolean
        Dim ret As Boolean = True
        Try
            ' _DataCol is a Visual Basic Collection, so the structure is stored boxed and
            ' positions start at 1.
            _DataCol.Add(Data)
        Catch ex As Exception
            ret = False
        End Try

        Return ret
    End Function

    Public Function DataAdd(ByVal DataSet As String) As Boolean
        Dim ret As Boolean = True
        Try
            ' The dataset constructor throws ArgumentException when the text is not valid Base64,
            ' which lands in the Catch and yields False; for example QUJD is accepted while abc is
            ' not.
            Dim ds As New KSSimpleContentDataset(DataSet)
            ret = DataAdd(ds)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    Public Function DataAdd(ByVal DataType As String, ByVal DataSet As String) As Boolean
        Dim ret As Boolean = True
        Try
            Dim ds As New KSSimpleContentDataset(DataType, DataSet)
            ret = DataAdd(ds)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    Public Function DataRemove(ByVal Index As Integer) As Boolean
        Dim ret As Boolean = True
        Try
            ' Collection.Remove with an Integer takes a 1-based position; an index out of range
            ' raises an exception, which becomes False.
            _DataCol.Remove(Index)
        Catch ex As Exception
            ret = False
        End Try
        Return ret
    End Function

    Public Sub DataClear()
        Try
            _DataCol.Clear()
        Catch ex As Exception
        End Try
    End Sub

    Public ReadOnly Property DataCount() As Integer
        Get
            Dim ret As Integer
            Try
                ret = _DataCol.Count
            Catch ex As Exception
                ' -1 signals that the count could not be read, as distinct from an empty
                ' collection's 0.
                ret = -1
            End Try
            Return ret
        End Get
    End Property

    Default Public ReadOnly Property DataItem(Index As Integer) As KSSimpleContentDataset
        Get
            ' The index is 1-based like the Collection, and an out-of-range index throws here,
            ' unlike DataRemove. Because the dataset is a structure, the returned value is a copy,
            ' and changing it does not alter the stored record.
            Return _DataCol.Item(Index)
        End Get
    End Property

    Public Function ToContentString() As String
        Dim IsOk As Boolean
        Return ToContentString(IsOk)
    End Function

    Public Function ToContentString(ByRef IsOk As Boolean) As String
        ' The overload without OldVers always writes the positional layout; the keyed layout with
        ' FormatVers and the request id comes only from the overload below with OldVers False.
        Return pvtToContentStrOld(IsOk)
    End Function

    Public Function ToContentString(ByRef IsOK As Boolean, ByVal OldVers As Boolean) As String
        If OldVers Then
            Return pvtToContentStrOld(IsOK)
        Else
            Return pvtToContentStrNew(IsOK)
        End If
    End Function

    ''' <summary>
    ''' Picks the parser by looking, after the start marker, for a FormatVers line whose decoded
    ''' value equals cFMTENTR. Content without one, such as output of the positional writer, goes to
    ''' pvtFromContentStringOld. Any exception, including malformed Base64 in the version line,
    ''' returns False.
    ''' </summary>
    Public Function FromContentString(ByVal ContentString As String) As Boolean
        ' Version 1.1.0.0 modified - Version extract

        Try
            Dim ret As Boolean = True

            ' Resetting here means that a parse that throws before the flag line is reached leaves
            ' IsCrypted False rather than the value from earlier content.
            _IsCrypted = "0"

            Dim str As New System.IO.StringReader(ContentString)
            Dim line As String = Nothing
            Dim isOk As Boolean = True
            Dim CopyUName As String = String.Empty
            Dim CopyIsCrypt As String = String.Empty
            Dim CopyCryptType As String = String.Empty
            Dim CopyTest As String = String.Empty
            Dim CopyData As String = String.Empty
            Dim ue As New System.Text.UnicodeEncoding()
            Dim sizecheck As Integer = 0
            Dim isStart As Boolean = False
            Dim IsExpanded As Boolean = False
            Dim IsVersionsExpanded As Boolean = False

            ' seek version info
            Do
                line = str.ReadLine
                If Not isStart Then
                    If Not String.IsNullOrEmpty(line) Then
                        isStart = line.Equals(cSTARTTOKKEN)
                    End If
                Else
                    ' sizecheck counts every line after the start marker, empty ones included; it
                    ' is consulted only when a FormatVers line carries an unexpected value, and
                    ' past the fifth line that ends the scan.
                    sizecheck += 1

                    If Not String.IsNullOrEmpty(line) Then

                        If line.Equals(cENDTOKKEN) Then
                            ' current end token impossible to find version
                            Exit Do
                        End If

                        If line.StartsWith(cFMTVERS) Then
                            Dim ue2 As New System.Text.UnicodeEncoding()
                            ' Decodes the way pvtToContentStrNew encodes: Base64 over UTF-16
                            ' bytes.
                            Dim sVersion As String = ue2.GetString(Convert.FromBase64String(line.Substring(cFMTVERS.Length)))
                            If sVersion.Equals(cFMTENTR) Then
                                IsVersionsExpanded = True
                                ' Version found
                                Exit Do
                            End If

                            If sizecheck > 5 Then
                                Exit Do
                            End If

                        End If

                    End If
                End If
            Loop Until line Is Nothing

            str.Dispose
            If IsVersionsExpanded Then
                ' expanded
                ret = pvtFromContentStringNew(ContentString)
            Else
                ' base 
                ret = pvtFromContentStringOld(ContentString)
            End If

            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uses the same version search as FromContentString, but the chosen parser fills only
    ''' UserName, CryptType, ServerKey, the crypt flag and, in the keyed layout, the request id. It
    ''' neither decrypts nor touches the record collection, so it works without UserPwd, and unlike
    ''' FromContentString it overwrites CryptType with the received value.
    ''' </summary>
    Public Function HeaderFromContentString(ByVal ContentString As String) As Boolean
        ' Version 1.1.0.0 modified - Version extract

        Try
            Dim ret As Boolean = True

            _IsCrypted = "0"

            Dim str As New System.IO.StringReader(ContentString)
            Dim line As String = Nothing
            Dim isOk As Boolean = True
            Dim CopyUName As String = String.Empty
            Dim CopyIsCrypt As String = String.Empty
            Dim CopyCryptType As String = String.Empty
            Dim CopyTest As String = String.Empty
            Dim CopyData As String = String.Empty
            Dim ue As New System.Text.UnicodeEncoding()
            Dim sizecheck As Integer = 0
            Dim isStart As Boolean = False
            Dim IsExpanded As Boolean = False
            Dim IsVersionsExpanded As Boolean = False

            ' seek version info
            Do
                line = str.ReadLine
                If Not isStart Then
                    If Not String.IsNullOrEmpty(line) Then
                        isStart = line.Equals(cSTARTTOKKEN)
                    End If
                Else
                    sizecheck += 1

                    If Not String.IsNullOrEmpty(line) Then

                        If line.Equals(cENDTOKKEN) Then
                            ' current end token impossible to find version
                            Exit Do
                        End If

                        If line.StartsWith(cFMTVERS) Then
                            If ue.GetString(Convert.FromBase64String(line.Substring(cFMTVERS.Length))).Equals(cFMTENTR) Then
                                IsVersionsExpanded = True
                                ' Version found
                                Exit Do
                            End If

                            If sizecheck > 5 Then
                                Exit Do
                            End If

                        End If

                    End If
                End If
            Loop Until line Is Nothing

            str.Dispose
            If IsVersionsExpanded Then
                ' expanded
                ret = pvtHeaderFromContentStringNew(ContentString)
            Else
                ' base 
                ret = pvtHeaderFromContentStringOld(ContentString)
            End If

            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds six lines: user name, password, crypt type, test phrase, server key or a dot for
    ''' none, and the Base64 of the ASCII record lines. It then Base64-encodes the UTF-16 bytes of
    ''' the whole text, and FromDataClone reads the lines back by position. No cipher is applied, so
    ''' UserPwd sits as a plain line under the Base64 wrapper.
    ''' </summary>
    Public Function MakeDataClone() As String
        Try

            Dim sb As New System.Text.StringBuilder()
            ' base data always a clear linewise definition without coding
            sb.AppendLine(UserName)
            sb.AppendLine(UserPwd)
            If CryptType.Length = 0 Then
                sb.AppendLine(cCRPTSTANDARD)
            Else
                sb.AppendLine(CryptType)
            End If

            If CryptTest.Length = 0 Then
                ' Assigning through the property stores the default phrase in this instance, so
                ' after a clone CryptTest is no longer empty, and later writes and reads use that
                ' value explicitly.
                CryptTest = cCRYPTTEST
            End If
            sb.AppendLine(CryptTest)
            If String.IsNullOrEmpty(ServerKey) Then
                sb.AppendLine(".")
            Else
                sb.AppendLine(ServerKey)
            End If

            ' data section with crypting for security reasons
            sb.AppendLine(Convert.ToBase64String(New System.Text.ASCIIEncoding().GetBytes(MakeDataLines(False))))

            ' Record lines hold only Base64 characters and the pipe, so the earlier ASCII step
            ' loses nothing, while this outer UTF-16 step keeps any characters in the name,
            ' password or server key.
            Return Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(sb.ToString()))
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Reads lines by position: 1 name, 2 password, 3 crypt type, 4 test phrase, 5 server key with
    ''' a dot meaning empty, 6 records. Empty lines still count, so positions stay aligned. Empty
    ''' input returns False, and a missing sixth line leaves the records as they were and returns
    ''' True.
    ''' </summary>
    Public Function FromDataClone(ByVal ClonedData As String) As Boolean
        Try
            Dim ret As Boolean = True

            If String.IsNullOrEmpty(ClonedData) Then
                ret = False
                Exit Function
            End If
            Dim sr As New System.IO.StringReader(New System.Text.UnicodeEncoding().GetString(Convert.FromBase64String(ClonedData)))
            Dim line As String = Nothing
            Dim ix As Integer = 0
            Do
                line = sr.ReadLine
                If line IsNot Nothing Then
                    ix += 1

                    Select Case ix
                        Case 1
                            UserName = line
                        Case 2
                            UserPwd = line
                        Case 3
                            ' Goes through the setter, so a blank third line leaves CryptType
                            ' empty, which the cipher selection treats like cstandard.
                            CryptType = line
                        Case 4
                            CryptTest = line
                        Case 5
                            If line.Equals(".") Then
                                ServerKey = String.Empty
                            Else
                                ServerKey = line
                            End If
                        Case 6
                            ' DecodeDataLines clears the collection first, so the clone replaces
                            ' the records rather than merging with them.
                            ret = DecodeDataLines(New System.Text.ASCIIEncoding().GetString(Convert.FromBase64String(line)))

                    End Select
                End If
            Loop Until line Is Nothing

            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' intern private section
    Private _DataCol As New Collection()
    Private _UserName As String = String.Empty
    Private _UserPwd As String = String.Empty
    ''' <summary>
    ''' Starting with the standard name means a new instance encrypts through KsSvrCrypt unless
    ''' another type is set.
    ''' </summary>
    Private _CrptType As String = cCRPTSTANDARD
    Private _CryptTest As String = String.Empty
    Private _ServerKey As String = String.Empty
    ' only readable will setting ignores 
    Private _IsCrypted As String = String.Empty
    Private _DecryptError As Boolean = False
    Private _RequestID As String = String.Empty
    Private _RequestIDNR As Integer = -1
    Private Shared _sIV As Byte() = {5, 78, 98, 55, 19, 158, 253, 45, 184, 2, 0, 45, 174, 218, 169, 197}

    ' data output
    Private Function MakeDataLines(ByRef IsOk As Boolean) As String
        Try

            ' Each record becomes one line of Base64 type, pipe and Base64 payload;
            ' DecodeDataLines relies on one record per line and skips empty lines. With no records
            ' the result is an empty string.
            Dim retstb As New System.Text.StringBuilder
            Dim ds As KSSimpleContentDataset
            ' assemble datasets to position for writer
            For Each ds In _DataCol
                retstb.AppendLine(ds.ToDataLine)
            Next

            ' get position from writer
            Dim ret As String = retstb.ToString

            ' test if is ok bevor encrypting
            IsOk = True

            Return ret

        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ' data input
    Private Function DecodeDataLines(ByVal Data As String) As Boolean
        Try

            ' Clearing first makes a parse replace the records; a line that FromDataLine rejects
            ' is dropped, and the method still returns True.
            _DataCol.Clear()

            ' send data string on position of the stringreader
            Dim sr As New System.IO.StringReader(Data)
            Dim line As String = Nothing

            Dim ix As Integer = 0
            Do
                line = sr.ReadLine
                If Not String.IsNullOrEmpty(line) Then

                    Dim ds As New KSSimpleContentDataset()

                    If ds.FromDataLine(line) Then
                        ' add  to  position collection
                        _DataCol.Add(ds)
                    End If

                End If
            Loop Until line Is Nothing

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' kennwort setting at version 1.1.0.0 modified / Extension of the cryptography methods
    Private Function EncryptData(ByVal Data As Byte()) As String
        ' Returns Base64 text. With neither user name nor password set it only Base64-encodes;
        ' otherwise the standard path uses the 32-byte key, and any other CryptType passes the raw
        ' 20-byte hash to CustomEncrpt.
        If UserName.Length = 0 And UserPwd.Length = 0 Then
            ' is base64 encoding only
            Return Convert.ToBase64String(Data)
        End If

        Dim CryptKey As Byte()
        Dim sha As New SHA1Managed()

        Dim db As Byte() = sha.ComputeHash(New UnicodeEncoding().GetBytes(_UserPwd))
        CryptKey = New Byte(31) {}

        db.CopyTo(CryptKey, 0)
        ' SHA1 of the UTF-16 password yields 20 bytes h0 to h19, which fill key bytes 0 to 19, and
        ' the first 12 hash bytes are copied again into bytes 20 to 31, giving h0..h19 h0..h11.
        ' DecryptData and DecryptDataA repeat the derivation, and content decrypts only if all of
        ' them agree.
        Array.Copy(db, 0, CryptKey, 20, 12)

        If CryptType = cCRPTSTANDARD OrElse CryptType.Length = 0 Then
            Return Convert.ToBase64String(KsSvrCrypt.EncryptData((Data), (CryptKey)))
        Else
            Return CustomEncrpt(Data, db, CryptType)
        End If
    End Function


    ''' <summary>
    ''' Hook for non-standard CryptType values. It receives the 20-byte SHA1 hash rather than the
    ''' 32-byte key and must return Base64 text, because readers Base64-decode what was written and
    ''' pass the bytes to CustomDecrptA, which has to invert this step. The base version applies no
    ''' cipher.
    ''' </summary>
    Protected Overridable Function CustomEncrpt(ByVal Data As Byte(), Key As Byte(), CrptType As String) As String
        ' Internal standard as unchanged data
        Try

            Return Convert.ToBase64String(Data)

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ' kennwort setting at version 1.1.0.0 modified / Extension of the cryptography methods
    Private Function DecryptData(ByVal Data As Byte()) As String
        ' Same checks and key as DecryptDataA, but the result is returned as Base64 text, and a
        ' throwing standard decryption gives an empty string.
        If UserName.Length = 0 And UserPwd.Length = 0 Then
            ' is base64 encoding only
            Return Convert.ToBase64String(Data)
        End If

        Dim CryptKey As Byte()
        Dim sha As New SHA1Managed()

        Dim db As Byte() = sha.ComputeHash(New UnicodeEncoding().GetBytes(_UserPwd))
        CryptKey = New Byte(31) {}

        db.CopyTo(CryptKey, 0)
        Array.Copy(db, 0, CryptKey, 20, 12)

        If CryptType = cCRPTSTANDARD OrElse CryptType.Length = 0 Then
            Try

                Return Convert.ToBase64String(KsSvrCrypt.DecryptData((Data), (CryptKey)))

            Catch ex As Exception
                Return String.Empty
            End Try
        Else
            Return CustomDecrpt(Data, db, CryptType)
        End If
    End Function

    ''' <summary>
    ''' Counterpart of CustomEncrpt for DecryptData, with the same 20-byte key; the base version
    ''' returns the input as Base64.
    ''' </summary>
    Protected Overridable Function CustomDecrpt(ByVal Data As Byte(), Key As Byte(), CrptType As String) As String
        ' Internal standard as unchanged data
        Try

            Return Convert.ToBase64String(Data)

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Byte-level decryption used by the full parsers; they have already replaced UserName with the
    ''' received name before calling. A throwing standard decryption returns an empty array, which
    ''' decodes to an empty string and so never equals the non-empty test phrase, ending in
    ''' DecryptError.
    ''' </summary>
    Private Function DecryptDataA(ByVal Data As Byte()) As Byte()
        If UserName.Length = 0 And UserPwd.Length = 0 Then
            ' is base64 encoding only
            Return Data
        End If

        Dim CryptKey As Byte()
        Dim sha As New SHA1Managed()
        ' Bugfix Version 1.1.0.0 modified 
        ' recover missing byte
        Dim db As Byte() = sha.ComputeHash(New UnicodeEncoding().GetBytes(_UserPwd))
        CryptKey = New Byte(31) {}

        db.CopyTo(CryptKey, 0)
        Array.Copy(db, 0, CryptKey, 20, 12)

        ' The cipher is chosen by this instance's CryptType, not by the crypt type carried in the
        ' content, so both ends must be set alike.
        If CryptType = cCRPTSTANDARD OrElse CryptType.Length = 0 Then
            Try

                Return KsSvrCrypt.DecryptData((Data), (CryptKey))

            Catch ex As Exception
                Return New Byte() {}
            End Try
        Else
            Return CustomDecrptA(Data, db, CryptType)
        End If
    End Function

    ' Version 1.1.0.0 expansion - added decodung Requstid
    Private Function DecodeReqstID(ByVal DataLine As String) As Boolean
        ' Parses REQSTID= followed by a Base64 UTF-16 id and an optional @number. For example an
        ' id A with number 7 arrives as REQSTID=QQA=@7, giving RequestID A and RequestIDNr 7,
        ' while REQSTID=QQA= gives -1. Base64 never contains @, so the first @ splits the parts.
        Try
            Dim ret As Boolean = True
            ' start cut version info REQSTID="
            DataLine = (String.Empty & DataLine).Trim()
            If DataLine.StartsWith(cREQID) Then
                Dim Reqst As String = DataLine.Substring(cREQID.Length)
                ' check line termination signature @
                Dim ix As Integer = Reqst.IndexOf("@")
                If ix < 0 Then
                    ' req varinten id befor
                    Me.RequestID = New UnicodeEncoding().GetString(Convert.FromBase64String(Reqst))
                    _RequestIDNR = -1
                Else
                    ' version id support 
                    Me.RequestID = New UnicodeEncoding().GetString(Convert.FromBase64String(Reqst.Substring(0, ix)))
                    ' An empty id drops any number and leaves -1.
                    If Not String.IsNullOrEmpty(_RequestID) Then
                        Try
                            ' A number that does not parse becomes -1, and a negative one is
                            ' clamped to -1 by the setter.
                            Me.RequestIDNr = Int32.Parse(Reqst.Substring(ix + 1))
                        Catch ex As Exception
                            Me.RequestIDNr = -1
                        End Try
                    Else
                        _RequestIDNR = -1
                    End If
                End If

            Else
                Return False
            End If

            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' Version 1.1.0.0 ext. outputing request id 
    Private Function MakeIDDataLine() As String
        ' Inverse of DecodeReqstID; without an id it yields an empty value, so the writer emits a
        ' bare REQSTID= line, which decodes back to an empty id and -1.
        Try

            If Not String.IsNullOrEmpty(_RequestID) Then
                If _RequestIDNR > -1 Then
                    Return Convert.ToBase64String(New UnicodeEncoding().GetBytes(_RequestID)) & "@" & _RequestIDNR.ToString
                Else
                    Return Convert.ToBase64String(New UnicodeEncoding().GetBytes(_RequestID))
                End If
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ' run methods  old no version token
    Private Function pvtToContentStrOld(ByRef IsOk As Boolean) As String
        Try
            IsOk = True

            Dim Sb As New System.Text.StringBuilder

            Sb.AppendLine(cSTARTTOKKEN)
            Sb.AppendLine(Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(UserName)))

            ' Encryption happens only when both name and password are non-empty; with just one of
            ' them set the content goes out unencrypted, and a receiver holding a password then
            ' rejects it with DecryptError.
            If UserName.Length > 0 And UserPwd.Length > 0 Then
                Sb.AppendLine("1")
                If CryptType.Length = 0 Then
                    Sb.AppendLine(Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(cCRPTSTANDARD)))
                Else
                    Sb.AppendLine(Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(CryptType)))
                End If

                Dim Crtest As String = cCRYPTTEST
                If CryptTest.Length > 0 Then
                    Crtest = CryptTest
                End If

                Dim sha As New SHA1Managed()
                Dim db As Byte() = sha.ComputeHash(New UnicodeEncoding().GetBytes(_UserPwd))
                Dim CryptKey(31) As Byte

                db.CopyTo(CryptKey, 0)
                Array.Copy(db, 0, CryptKey, 20, 12)
                Dim dt As String = String.Empty

                ' EncryptData derives its own key from UserPwd, so the test phrase and the data
                ' share key and cipher; the reader decrypts the phrase first to check the password
                ' before touching the data.
                dt = EncryptData(New UnicodeEncoding().GetBytes(Crtest))
                Sb.AppendLine(dt)

                If String.IsNullOrEmpty(ServerKey) Then
                    Sb.AppendLine(".")
                Else
                    Sb.AppendLine(ServerKey)
                End If

                ' A failure while building the record lines sets IsOk False through the ByRef
                ' argument, and the whole result becomes empty.
                dt = EncryptData(New System.Text.ASCIIEncoding().GetBytes(MakeDataLines(IsOk)))
                If Not IsOk Then
                    Return String.Empty
                End If

                Sb.AppendLine(dt)
            Else
                Sb.AppendLine("0")
                Sb.AppendLine(String.Empty)
                Sb.AppendLine(String.Empty)
                If String.IsNullOrEmpty(ServerKey) Then
                    Sb.AppendLine(".")
                Else
                    Sb.AppendLine(ServerKey)
                End If
                If Not IsOk Then
                    Return String.Empty
                End If

                ' Unencrypted data is only Base64 of the ASCII record lines, which the readers
                ' undo directly.
                Sb.AppendLine(Convert.ToBase64String(New System.Text.ASCIIEncoding().GetBytes(MakeDataLines(IsOk))))

            End If

            Sb.Append(cENDTOKKEN)

            Return Sb.ToString()
        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ' run methods expanded with version token
    Private Function pvtToContentStrNew(ByRef IsOk As Boolean) As String
        ' Keyed layout: start marker, FormatVers line, then the UserName=, IsCrypt=, CryptType=,
        ' CryptTest=, ServerKey= and REQSTID= lines, the <DATA> marker, the data line and the end
        ' marker. FormatVers sits right after the start marker, where the version search finds it
        ' first. The server key is written as is, empty included, with no dot placeholder.
        Try
            IsOk = True

            Dim Sb As New System.Text.StringBuilder

            Sb.AppendLine(cSTARTTOKKEN)
            Sb.AppendLine(cFMTVERS & Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(cFMTENTR)))

            ' username codierung is now general rule
            Sb.AppendLine(cUSERNAME & Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(UserName)))

            If UserName.Length > 0 And UserPwd.Length > 0 Then
                Sb.AppendLine("IsCrypt=1")
                If CryptType.Length = 0 Then
                    Sb.AppendLine(cCRYPTTYPE & Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(cCRPTSTANDARD)))
                Else
                    Sb.AppendLine(cCRYPTTYPE & Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(CryptType)))
                End If

                Dim Crtest As String = cCRYPTTEST
                If CryptTest.Length > 0 Then
                    Crtest = CryptTest
                End If

                Dim sha As New SHA1Managed()
                Dim db As Byte() = sha.ComputeHash(New UnicodeEncoding().GetBytes(_UserPwd))
                Dim CryptKey(31) As Byte

                db.CopyTo(CryptKey, 0)
                Array.Copy(db, 0, CryptKey, 20, 12)
                Dim dt As String = String.Empty

                dt = EncryptData(New UnicodeEncoding().GetBytes(Crtest))
                Sb.AppendLine(cCRYPTENTRYTEST & dt)

                Sb.AppendLine(cSVRKEY & ServerKey)

                ' The REQSTID line is always written; without an id its value is empty.
                Sb.AppendLine(cREQID & MakeIDDataLine())

                Sb.AppendLine(cDATASTART)

                dt = EncryptData(New System.Text.ASCIIEncoding().GetBytes(MakeDataLines(IsOk)))
                If Not IsOk Then
                    Return String.Empty
                End If

                Sb.AppendLine(dt)
            Else
                Sb.AppendLine("IsCrypt=0")
                ' Bare prefixes: the reader decodes the empty CryptType value to an empty string
                ' and does not use the test value on the unencrypted path.
                Sb.AppendLine(cCRYPTTYPE)
                Sb.AppendLine(cCRYPTENTRYTEST)
                Sb.AppendLine(cSVRKEY & ServerKey)

                Sb.AppendLine(cREQID & MakeIDDataLine())

                Sb.AppendLine(cDATASTART)

                If Not IsOk Then
                    Return String.Empty
                End If

                Sb.AppendLine(Convert.ToBase64String(New System.Text.ASCIIEncoding().GetBytes(MakeDataLines(IsOk))))

            End If

            Sb.Append(cENDTOKKEN)

            Return Sb.ToString()
        Catch ex As Exception
            IsOk = False
            Return String.Empty
        End Try
    End Function

    ' text from content
    Private Function pvtFromContentStringOld(ByVal ContentString As String) As Boolean
        ' Reads the positional layout by counting lines after <TSSC>. sizecheck rises on every
        ' line, empty ones too, so in unencrypted content the two blank lines still advance to the
        ' server key at 5 and the data at 6. The user name is Base64-decoded after the loop; the
        ' content's crypt type is read, but the cipher follows this instance's CryptType.
        Try
            Dim ret As Boolean = True

            _IsCrypted = "0"

            Dim str As New System.IO.StringReader(ContentString)
            Dim line As String = Nothing
            Dim isOk As Boolean = True
            Dim CopyUName As String = String.Empty
            Dim CopyIsCrypt As String = String.Empty
            Dim CopyCryptType As String = String.Empty
            Dim CopyTest As String = String.Empty
            Dim CopyData As String = String.Empty
            Dim ue As New System.Text.UnicodeEncoding()
            Dim sizecheck As Integer = 0
            Dim isStart As Boolean = False

            Do
                line = str.ReadLine
                If Not isStart Then
                    If Not String.IsNullOrEmpty(line) Then
                        isStart = line.Equals(cSTARTTOKKEN)
                    End If
                Else
                    sizecheck += 1

                    If Not String.IsNullOrEmpty(line) Then

                        If line.Equals(cENDTOKKEN) Then
                            Exit Do
                        Else

                            Select Case sizecheck
                                Case 1
                                    CopyUName = line
                                Case 2
                                    CopyIsCrypt = line
                                    ' The raw second line becomes the flag, so IsCrypted is True
                                    ' only when it reads exactly 1.
                                    _IsCrypted = line
                                Case 3
                                    CopyCryptType = ue.GetString(Convert.FromBase64String(line))
                                Case 4
                                    'Test Verification
                                    CopyTest = line
                                Case 5
                                    If line.Equals(".") Then
                                        ServerKey = String.Empty
                                    Else
                                        ServerKey = line
                                    End If
                                Case 6
                                    CopyData = line
                            End Select

                        End If
                    End If
                End If
            Loop Until line Is Nothing

            Dim UniEnc As New System.Text.UnicodeEncoding()
            Dim asc As New System.Text.ASCIIEncoding()

            UserName = UniEnc.GetString(Convert.FromBase64String(CopyUName))

            ' Only exactly 0 selects the plain path; any other flag, including a missing one, goes
            ' to decryption. Plain content is refused whenever this instance holds a password.
            If CopyIsCrypt.Equals("0") Then
                ' not crypted data
                If UserPwd.Length > 0 Then
                    ' a password is set, so the content has to be crypted
                    _DecryptError = True
                    ret = False
                Else
                    ret = DecodeDataLines(asc.GetString(Convert.FromBase64String(CopyData)))
                End If
            Else
                _DecryptError = False
                ' extract data
                Dim td As String = String.Empty
                ' The decrypted test phrase is compared with this instance's CryptTest, or with
                ' the default phrase when CryptTest is empty, and only a match lets the data be
                ' decrypted. For example, a sender using CryptTest abc and a receiver with no
                ' CryptTest compare against the default and end with DecryptError.
                td = UniEnc.GetString(DecryptDataA(Convert.FromBase64String(CopyTest)))
                ' test verificaiton
                If CryptTest.Length > 0 Then
                    If td = CryptTest Then
                        ' The decrypted bytes are read as ASCII because the writer built them from
                        ' ASCII record lines.
                        td = asc.GetString(DecryptDataA(Convert.FromBase64String(CopyData)))
                        ret = DecodeDataLines(td)
                    Else
                        _DecryptError = True
                        ret = False
                    End If
                Else
                    If td = cCRYPTTEST Then
                        td = asc.GetString(DecryptDataA(Convert.FromBase64String(CopyData)))
                        ret = DecodeDataLines(td)
                    Else
                        _DecryptError = True
                        ret = False
                    End If
                End If
            End If

            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' text from content
    Private Function pvtFromContentStringNew(ByVal ContentString As String) As Boolean
        ' Reads the keyed layout by prefix, in any order and without needing the start marker.
        ' Before <DATA>, lines that match no prefix, such as the start and FormatVers lines, are
        ' ignored; after it, the last unmatched non-empty line becomes the data. Decryption then
        ' follows the same rules as the positional reader.
        Try
            Dim ret As Boolean = True

            _IsCrypted = "0"

            Dim str As New System.IO.StringReader(ContentString)
            Dim line As String = Nothing
            Dim isOk As Boolean = True
            Dim CopyUName As String = String.Empty
            Dim CopyIsCrypt As String = String.Empty
            Dim CopyCryptType As String = String.Empty
            Dim CopyTest As String = String.Empty
            Dim CopyData As String = String.Empty
            Dim ue As New System.Text.UnicodeEncoding()
            Dim sizecheck As Integer = 0
            Dim isStart As Boolean = False
            Dim IsExpanded As Boolean = False
            Dim IsVersionsExpanded As Boolean = False

            ' seek version info
            Do
                line = str.ReadLine
                If Not String.IsNullOrEmpty(line) Then

                    ' extraction of the information from the header
                    Select Case True
                        Case line.StartsWith(cUSERNAME)
                            CopyUName = line.Substring(cUSERNAME.Length)

                        Case line.StartsWith(cCRYPT)
                            CopyIsCrypt = line.Substring(cCRYPT.Length)
                            _IsCrypted = CopyIsCrypt

                        Case line.StartsWith(cCRYPTTYPE)
                            CopyCryptType = ue.GetString(Convert.FromBase64String(line.Substring(cCRYPTTYPE.Length)))

                        Case line.StartsWith(cCRYPTENTRYTEST)
                            CopyTest = line.Substring(cCRYPTENTRYTEST.Length)

                        Case line.StartsWith(cSVRKEY)
                            ' The server key is taken verbatim after the prefix, with no dot
                            ' mapping, matching what pvtToContentStrNew writes.
                            ServerKey = line.Substring(cSVRKEY.Length)

                        Case line.StartsWith(cREQID)
                            ' The result is ignored; a line whose Base64 fails to decode leaves
                            ' the request fields unchanged, and parsing continues.
                            DecodeReqstID(line)

                        ' This test comes after the prefix tests, so the marker is recognised only
                        ' when no prefix matched; Trim tolerates surrounding spaces on the marker
                        ' alone.
                        Case line.Trim.Equals(cDATASTART)
                            IsExpanded = True

                        Case line.Equals(cENDTOKKEN)
                            ' datenende vorzeitig erkennen
                            Exit Do

                        Case Else
                            If IsExpanded Then
                                ' if expanded set whole data; till end token
                                ' data line is UNICode text codiert
                                CopyData = line
                            End If
                    End Select

                End If
            Loop Until line Is Nothing

            str.Dispose

            Dim UniEnc As New System.Text.UnicodeEncoding()
            Dim asc As New System.Text.ASCIIEncoding()

            UserName = UniEnc.GetString(Convert.FromBase64String(CopyUName))

            ' Same decision as the positional reader: 0 with a local password is refused, 0
            ' without one is plain Base64, and any other flag value is decrypted and checked
            ' against the test phrase.
            If CopyIsCrypt.Equals("0") Then
                ' not crypted data
                If UserPwd.Length > 0 Then
                    ' a password is set, so the content has to be crypted
                    _DecryptError = True
                    ret = False
                Else
                    ret = DecodeDataLines(asc.GetString(Convert.FromBase64String(CopyData)))
                End If
            Else
                _DecryptError = False
                ' extract data
                Dim td As String = String.Empty
                td = UniEnc.GetString(DecryptDataA(Convert.FromBase64String(CopyTest)))
                ' test verificaiton
                If CryptTest.Length > 0 Then
                    If td = CryptTest Then
                        td = asc.GetString(DecryptDataA(Convert.FromBase64String(CopyData)))
                        ret = DecodeDataLines(td)
                    Else
                        _DecryptError = True
                        ret = False
                    End If
                Else
                    If td = cCRYPTTEST Then
                        td = asc.GetString(DecryptDataA(Convert.FromBase64String(CopyData)))
                        ret = DecodeDataLines(td)
                    Else
                        _DecryptError = True
                        ret = False
                    End If
                End If
            End If

            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function


    ' text from content
    Private Function pvtHeaderFromContentStringOld(ByVal ContentString As String) As Boolean
        Try
            Dim ret As Boolean = True

            _IsCrypted = "0"

            Dim str As New System.IO.StringReader(ContentString)
            Dim line As String = Nothing
            Dim isOk As Boolean = True
            Dim CopyUName As String = String.Empty
            Dim CopyIsCrypt As String = String.Empty
            Dim CopyCryptType As String = String.Empty
            Dim CopyTest As String = String.Empty
            Dim CopyData As String = String.Empty
            Dim ue As New System.Text.UnicodeEncoding()
            Dim sizecheck As Integer = 0
            Dim isStart As Boolean = False

            Do
                line = str.ReadLine
                If Not isStart Then
                    If Not String.IsNullOrEmpty(line) Then
                        isStart = line.Equals(cSTARTTOKKEN)
                    End If
                Else
                    sizecheck += 1

                    If Not String.IsNullOrEmpty(line) Then

                        If line.Equals(cENDTOKKEN) Then
                            Exit Do
                        Else

                            Select Case sizecheck
                                Case 1
                                    CopyUName = ue.GetString(Convert.FromBase64String(line))
                                Case 2
                                    CopyIsCrypt = line
                                    _IsCrypted = line
                                Case 3
                                    CopyCryptType = ue.GetString(Convert.FromBase64String(line))
                                Case 5
                                    If line.Equals(".") Then
                                        ServerKey = String.Empty
                                    Else
                                        ServerKey = line
                                    End If

                            End Select

                        End If
                    End If
                End If
            Loop Until line Is Nothing

            Dim UniEnc As New System.Text.UnicodeEncoding()
            Dim asc As New System.Text.ASCIIEncoding()

            UserName = CopyUName

            CryptType = CopyCryptType


            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ' text from content
    Private Function pvtHeaderFromContentStringNew(ByVal ContentString As String) As Boolean
        ' Header-only read of the keyed layout; it stops at <DATA>, so nothing after the marker is
        ' examined, and the CryptTest line falls through unread.
        Try
            Dim ret As Boolean = True

            _IsCrypted = "0"

            Dim str As New System.IO.StringReader(ContentString)
            Dim line As String = Nothing
            Dim isOk As Boolean = True
            Dim CopyUName As String = String.Empty
            Dim CopyIsCrypt As String = String.Empty
            Dim CopyCryptType As String = String.Empty
            Dim CopyTest As String = String.Empty
            Dim CopyData As String = String.Empty
            Dim ue As New System.Text.UnicodeEncoding()
            Dim sizecheck As Integer = 0
            Dim isStart As Boolean = False
            Dim IsExpanded As Boolean = False
            Dim IsVersionsExpanded As Boolean = False

            Do
                line = str.ReadLine
                If Not String.IsNullOrEmpty(line) Then

                    ' extraction of the information from the header
                    Select Case True
                        Case line.StartsWith(cUSERNAME)
                            CopyUName = ue.GetString(Convert.FromBase64String(line.Substring(cUSERNAME.Length)))

                        Case line.StartsWith(cCRYPT)
                            CopyIsCrypt = line.Substring(cCRYPT.Length)
                            _IsCrypted = CopyIsCrypt

                        Case line.StartsWith(cCRYPTTYPE)
                            CopyCryptType = ue.GetString(Convert.FromBase64String(line.Substring(cCRYPTTYPE.Length)))

                        Case line.StartsWith(cSVRKEY)
                            ServerKey = line.Substring(cSVRKEY.Length)

                        Case line.StartsWith(cREQID)
                            DecodeReqstID(line)

                        Case line.Trim.Equals(cDATASTART)
                            Exit Do

                    End Select

                End If
            Loop Until line Is Nothing

            str.Dispose

            UserName = CopyUName

            CryptType = CopyCryptType


            Return ret
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Byte counterpart used by the full parsers for non-standard CryptType values. It gets the
    ''' bytes after Base64 decoding plus the 20-byte hash, and its output is read as UTF-16 for the
    ''' test phrase and ASCII for the data. The base version returns the bytes unchanged, matching
    ''' the base CustomEncrpt.
    ''' </summary>
    Protected Overridable Function CustomDecrptA(ByVal Data As Byte(), Key As Byte(), CrptType As String) As Byte()
        ' Internal standard as unchanged data
        Try

            Return Data

        Catch ex As Exception
            Return New Byte() {}
        End Try
    End Function

    ''' <summary>
    ''' Shared copy of HttpContentType for callers without an instance.
    ''' </summary>
    Public Shared ReadOnly Property HttpContentTypeS() As String
        Get
            Return cHTTPTYPE
        End Get
    End Property

    ''' <summary>
    ''' One record: a free-text type and a payload that must be valid Base64. As a structure it is
    ''' copied on assignment and when read back from the collection.
    ''' </summary>
    Public Structure KSSimpleContentDataset
        Private Const cSEPERATOR As String = "|"

        Private _DataType As String
        Private _Data As String

        Public Sub New(ByVal xData As String)
            Me.Data = xData
        End Sub

        Public Sub New(ByVal xDataType As String, ByVal xData As String)
            Me.DataType = xDataType
            Me.Data = xData
        End Sub

        Public ReadOnly Property Seperator() As String
            Get
                Return KSSimpleContentDataset.cSEPERATOR
            End Get
        End Property

        Public Property DataType() As String
            Get
                ' Concatenation with String.Empty covers a default structure, whose fields are
                ' Nothing until a constructor or setter runs.
                Return (String.Empty & _DataType).Trim
            End Get
            Set(ByVal value As String)
                _DataType = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property Data() As String
            Get
                Return (String.Empty & _Data).Trim
            End Get
            Set(ByVal value As String)
                ' Rejects text Convert.FromBase64String cannot parse, so a stored payload never
                ' contains the pipe; ToDataLine and FromDataLine depend on this to split type from
                ' payload.
                If Not CheckData(value) Then
                    Throw New ArgumentException("Data has no valid Base64-coding")
                End If
                _Data = (String.Empty & value).Trim()
            End Set
        End Property

        Public Function ToDataLine() As String
            Try
                Dim ret As String = String.Empty

                ' The type is Base64 of its UTF-16 bytes, so any characters, pipes included,
                ' survive; the payload is appended as stored. For example type A and data QUJD
                ' give QQA=|QUJD.
                ret = Convert.ToBase64String(New System.Text.UnicodeEncoding().GetBytes(String.Empty & _DataType))

                Return ret & KSSimpleContentDataset.cSEPERATOR & (String.Empty & _Data)
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        Public Function FromDataLine(ByVal DataLine As String) As Boolean
            Try
                Dim ret As Boolean = True
                ' Part 0 is the encoded type and part 1 the payload. A line without a pipe has no
                ' part 1, and the resulting exception returns False; parts after the second are
                ' ignored.
                Dim parts As String() = DataLine.Split(KSSimpleContentDataset.cSEPERATOR.ToCharArray)

                ' The type is set even when the payload check then fails; DecodeDataLines discards
                ' such a record because the result is False.
                Me.DataType = New System.Text.UnicodeEncoding().GetString(Convert.FromBase64String(parts(0)))

                If CheckData(parts(1)) Then
                    ' Stored directly, so the Data setter's trim is skipped.
                    _Data = parts(1)
                Else
                    ret = False
                End If

                Return ret
            Catch ex As Exception
                Return False
            End Try
        End Function

        Private Function CheckData(ByVal xDta As String) As Boolean
            Try
                ' Only whether the conversion succeeds matters; the decoded bytes are not kept.
                Dim ab As Byte() = Convert.FromBase64String(xDta)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function


    End Structure

End Class

End Namespace
