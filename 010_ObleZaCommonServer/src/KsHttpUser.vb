' Holds one HTTP user's ID, name, password, lock flag, validity window and semicolon-delimited
' rights, and turns them into text for storage, transport and auth headers. ToTransportString
' writes one "Token=value" line per field, encodes the text as UTF-16 and then as Base64.
' FromTransportString reverses those steps, and the first line it does not recognise goes, with
' the rest of the text, to AddDataFromTranspStr, the counterpart of AddDataToTranspStr, so derived
' classes can add their own lines. The crypt flag travels as a four-character prefix of the user
' ID, and GetUserIDofHeader strips it again. The encrypt and decrypt methods build a 32-byte key
' from a SHA-1 hash of the password, and they pass data through when the name or the password is
' empty.
Imports System.Security.Cryptography
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO
Imports System.Text
Imports ObleZa.Common.Server.Security

''' <summary>
''' Represents a Http User
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Class KsHttpUser

  ''' <summary>
  ''' FromTransportString tests these prefixes with StartsWith in a fixed order, so a new token must
  ''' not begin with the text of an existing one or the earlier case would capture it.
  ''' </summary>
  Private Const cTOKENUSERID As String = "UserID="
  Private Const cTOKENUSERNAME As String = "UserName="
  Private Const cTOKENUSERPWD As String = "UserPwd="
  Private Const cTOKENISLOCKED As String = "IsLocked="
  Private Const cTOKENVALIDFROM As String = "ValidFrom="
  Private Const cTOKENVALIDUPTO As String = "ValidUpTo="
  Private Const cTOKENRIGHTS As String = "Rights="

  ''' <summary>
  ''' Both markers are four characters long, and the parsing code cuts by cCRYPTNO.Length or
  ''' cCRYPTYES.Length, so they must keep the same length.
  ''' </summary>
  Private Const cCRYPTYES As String = "$$%1"
  Private Const cCRYPTNO As String = "$$%0"

#Region "fields"

  Private _UserID As String = String.Empty
  Private _UserName As String = String.Empty
  Private _UserPwd As String = String.Empty
  Private _IsLocked As Boolean = False
  ''' <summary>
  ''' The defaults are the same bounds that the ValidFrom and ValidUpTo setters clamp to.
  ''' </summary>
  Private _ValidFrom As DateTime = New Date(2000, 1, 1)
  Private _ValidUpTo As DateTime = New Date(2100, 1, 1)
  Private _Rights As String = String.Empty


  ''' <summary>
  ''' The flag is kept as its marker text so it can be put directly in front of the user ID in the
  ''' transport string and in the auth header.
  ''' </summary>
  Private _CryptData As String = cCRYPTNO

#End Region

#Region "properties"
  ''' <summary>
  ''' Gets/sets the User-ID
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property UserID() As String
    Get
      Return _UserID
    End Get
    Set(ByVal Value As String)
      ' Concatenating with String.Empty turns Nothing into "" before Trim, so a Nothing value is
      ' stored as an empty ID instead of throwing.
      _UserID = (String.Empty & Value).Trim
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets the User name
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property UserName() As String
    Get
      Return _UserName
    End Get
    Set(ByVal Value As String)
      _UserName = (String.Empty & Value).Trim
    End Set
  End Property


  Public Property IsLocked() As Boolean
    Get
      Return _IsLocked
    End Get
    Set(ByVal Value As Boolean)
      _IsLocked = Value
    End Set
  End Property
  ''' <summary>
  ''' Used only by the transport string. On reading, any text other than "1" after trimming unlocks
  ''' the user.
  ''' </summary>
  Private Property sIsLocked() As String
    Get
      If _IsLocked Then
        Return "1"
      Else
        Return "0"
      End If
    End Get
    Set(ByVal Value As String)
      _IsLocked = (String.Empty & Value).Trim.Equals("1")
    End Set
  End Property


  ''' <summary>
  ''' Gets/sets valid date from
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property ValidFrom() As DateTime
    Get
      Return _ValidFrom
    End Get
    Set(ByVal Value As DateTime)
      ' Clamps the value into 2000-01-01 to 2100-01-01: 1999-12-31 becomes 2000-01-01, and
      ' 2150-06-01 becomes 2100-01-01. It is not checked against ValidUpTo, so a start after the
      ' end is kept, and UserIsValid then returns False.
      Select Case True
        Case Value < New Date(2000, 1, 1)
          _ValidFrom = New Date(2000, 1, 1)

        Case Value >= New Date(2100, 1, 1)
          _ValidFrom = New Date(2100, 1, 1)

        Case Else
          _ValidFrom = Value

      End Select
    End Set
  End Property

  ''' <summary>
  ''' Gets/sets valid date up to
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property ValidUpTo() As DateTime
    Get
      Return _ValidUpTo
    End Get
    Set(ByVal Value As DateTime)
      Select Case True
        Case Value < New Date(2000, 1, 1)
          _ValidUpTo = New Date(2000, 1, 1)

        Case Value >= New Date(2100, 1, 1)
          _ValidUpTo = New Date(2100, 1, 1)

        Case Else
          _ValidUpTo = Value

      End Select
    End Set
  End Property

  ''' <summary>
  ''' Gets/Sets the Password
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property UserPwd() As String
    Get
      Return _UserPwd
    End Get
    Set(ByVal Value As String)
      Me._UserPwd = (String.Empty & Value).Trim
    End Set
  End Property

  ''' <summary>
  ''' Gets/Sets the Rights
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  ''' <example>Rigts are separated by ";" e.g.  ";Right1;Right2;Right3;"</example>
  Public Property Rights() As String
    Get
      Return _Rights
    End Get
    Set(ByVal Value As String)
      ' Semicolons are wrapped around the value so every right is delimited on both sides: "A;B"
      ' becomes ";A;B;", and Nothing or "" becomes ";".
      _Rights = (String.Empty & Value).Trim
      If Not _Rights.StartsWith(";") Then _Rights = ";" & _Rights
      If Not _Rights.EndsWith(";") Then _Rights = _Rights & ";"
    End Set
  End Property

  ''' <summary>
  ''' Gets/Sets indication that the data will be crypted
  ''' </summary>
  ''' <value></value>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Property CryptData() As Boolean
    Get
      ' Any four characters other than cCRYPTYES read from a transport string give False.
      Return _CryptData.Equals(cCRYPTYES)
    End Get
    Set(ByVal Value As Boolean)
      If Value Then
        _CryptData = cCRYPTYES
      Else
        _CryptData = cCRYPTNO
      End If
    End Set
  End Property

#End Region
  ''' <summary>
  ''' Checks whether the User has a specific right
  ''' </summary>
  ''' <param name="Right"></param>
  ''' <param name="CaseSensitive"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function HasRight(ByVal Right As String, ByVal CaseSensitive As Boolean) As Boolean
    Dim sRet As String
    Try
      ' The requested right is wrapped in semicolons just as Rights is, so "Read" matches ";Read;"
      ' but not ";ReadAll;".
      sRet = (String.Empty & Right).Trim
      If String.IsNullOrEmpty(sRet) Then
        Return False
      ElseIf _Rights.Length < 3 Then
        Return False
      End If

      If Not sRet.StartsWith(";") Then sRet = ";" & sRet
      If Not sRet.EndsWith(";") Then sRet = sRet & ";"

      If CaseSensitive Then
        Return _Rights.IndexOf(sRet) > -1
      Else
        Return _Rights.ToLower.IndexOf(sRet.ToLower) > -1
      End If

    Catch ex As System.Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Checks whether the User is valid
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function UserIsValid() As Boolean
    If _IsLocked Then
      Return False
    End If
    ' The user counts as valid when it is not locked, the local time lies inclusively inside the
    ' window, and the ID and password are both non-empty.
    Return (Now >= (_ValidFrom) And Now <= (_ValidUpTo) And UserID.Length > 0 And UserPwd.Length > 0)
  End Function

  ''' <summary>
  ''' Clones a User
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function MyClone() As KsHttpUser
    Try
      ' A deep copy is made by a binary-serialization round trip, so fields added by derived
      ' classes must be serializable, or the clone comes back as Nothing.
      Dim serializer As New BinaryFormatter
      Dim stream As New MemoryStream

      serializer.Serialize(stream, Me)
      stream.Position = 0
      Return CType(serializer.Deserialize(stream), KsHttpUser)

    Catch ex As System.Exception
      Return Nothing

    End Try
  End Function

  ''' <summary>
  ''' Creates a transportstring including or not including the password.
  ''' Lated based on Base64
  ''' </summary>
  ''' <param name="WithPwd">Specifies whether the password will be included in the transport string</param>
  ''' <returns>Transportstring for this Object</returns>
  ''' <remarks></remarks>
  Public Function ToTransportString(ByVal WithPwd As Boolean) As String
    Dim sb As StringBuilder
    Dim sOfDerived As String

    Try
      sb = New StringBuilder

      ' The crypt marker sits in front of the ID on the same line, and FromTransportString splits
      ' it off by length.
      sb.AppendLine(cTOKENUSERID & _CryptData & UserID)
      sb.AppendLine(cTOKENUSERNAME & UserName)
      If WithPwd Then
        sb.AppendLine(cTOKENUSERPWD & UserPwd)
      Else
        ' The empty token is still written, so reading this string back sets UserPwd to "" and
        ' clears any password already held.
        sb.AppendLine(cTOKENUSERPWD)
      End If
      sb.AppendLine(cTOKENISLOCKED & sIsLocked)
      ' ToBinary keeps the DateTimeKind together with the ticks, so FromBinary restores the same
      ' value.
      sb.AppendLine(cTOKENVALIDFROM & ValidFrom.ToBinary.ToString())
      sb.AppendLine(cTOKENVALIDUPTO & ValidUpTo.ToBinary.ToString())
      sb.AppendLine(cTOKENRIGHTS & Rights)
      ' Derived text is added with Append, not AppendLine, so it must supply its own line breaks.
      sOfDerived = AddDataToTranspStr()
      If Not String.IsNullOrEmpty(sOfDerived) Then
        sb.Append(sOfDerived)
      End If

      'Alle Strings in sb sind nun Unicode
      'Also mit UnicodeEncoding in Bytes konvertieren
      'Anschliessend in einen Base64-String umwandeln
      Return Convert.ToBase64String((New UnicodeEncoding).GetBytes(sb.ToString))

    Catch ex As System.Exception
      ' An empty result means failure, and WriteToFile counts it that way.
      Return String.Empty

    End Try
  End Function

  ''' <summary>
  ''' Reads a transportstring
  ''' </summary>
  ''' <param name="Data"></param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function FromTransportString(ByVal Data As String) As Boolean
    Dim sRet As Boolean
    Dim sr As StringReader
    Dim sLine As String
    Dim sUserID As String
    Dim sOld As String

    Try
      sRet = True
      ' Decodes Base64 and then UTF-16, the mirror of ToTransportString. Invalid Base64 throws and
      ' the method returns False.
      sr = New StringReader((New UnicodeEncoding).GetString(Convert.FromBase64String(Data)))

      sLine = Nothing
      Do
        sLine = sr.ReadLine
        If Not String.IsNullOrEmpty(sLine) Then
          Select Case True
            Case sLine.StartsWith(cTOKENISLOCKED)
              sIsLocked = sLine.Substring(cTOKENISLOCKED.Length)
            Case sLine.StartsWith(cTOKENRIGHTS)
              Rights = sLine.Substring(cTOKENRIGHTS.Length)
            Case sLine.StartsWith(cTOKENUSERID)
              sUserID = sLine.Substring(cTOKENUSERID.Length)
              ' The first four characters after the token are the crypt marker, and the rest is
              ' the ID. A shorter value throws and the method returns False, while fields parsed
              ' earlier stay set.
              UserID = sUserID.Substring(cCRYPTNO.Length)
              _CryptData = sUserID.Substring(0, cCRYPTNO.Length)
            Case sLine.StartsWith(cTOKENUSERNAME)
              UserName = sLine.Substring(cTOKENUSERNAME.Length)
            Case sLine.StartsWith(cTOKENUSERPWD)
              UserPwd = sLine.Substring(cTOKENUSERPWD.Length)
            Case sLine.StartsWith(cTOKENVALIDFROM)  'since KSTcp 1.1.2
              ValidFrom = DateTime.FromBinary(Int64.Parse(sLine.Substring(cTOKENVALIDFROM.Length)))
            Case sLine.StartsWith(cTOKENVALIDUPTO)  'since KSTcp 1.1.2
              ValidUpTo = DateTime.FromBinary(Int64.Parse(sLine.Substring(cTOKENVALIDUPTO.Length)))
            Case Else
              ' ReadToEnd empties the reader, so the loop ends after this call. Known tokens that
              ' follow the first unknown line go to the hook, and the hook's result becomes the
              ' return value.
              sOld = sLine & sr.ReadToEnd
              sRet = AddDataFromTranspStr(sOld)
          End Select
        End If
      Loop Until sLine Is Nothing

    Catch ex As System.Exception
      Return False

    End Try

    Return sRet
  End Function

  ''' <summary>
  ''' Produces "KsHttpAuth " followed by Base64 of the UTF-16 marker plus ID, or "" when there is no
  ''' ID.
  ''' </summary>
  Public Function MakeAuthHeader() As String
    Dim sVal As String
    Try
      If String.IsNullOrEmpty(UserID) Then
        Return String.Empty
      End If

      sVal = "KsHttpAuth " & Convert.ToBase64String((New UnicodeEncoding).GetBytes(_CryptData & UserID))
      Return sVal

    Catch ex As System.Exception
      Return String.Empty

    End Try
  End Function

  Public Function MakeAuthHeader(ByVal RefStr As String) As String
    Dim sVal As String
    Dim oShaM As SHA1Managed
    Dim sChkStr As String
    Dim sBytes() As Byte
    Try
      If String.IsNullOrEmpty(UserID) Then
        'Anmeldung an User leider noch nicht möglich.. 
        'Vielleicht in einem MultiPage-Setup verwenden...
        Return String.Empty
      End If

      If String.IsNullOrEmpty(RefStr) Then
        sVal = "KsHttpAuth " & Convert.ToBase64String((New UnicodeEncoding).GetBytes(_CryptData & UserID))
      Else
        oShaM = New SHA1Managed
        sBytes = EncryptDataA((New UnicodeEncoding).GetBytes(RefStr))
        ' The check value is the Base64 SHA-1 of RefStr after EncryptDataA. CheckAuth recomputes
        ' it with the receiving user's password.
        sChkStr = "&&CHK=" & Convert.ToBase64String(oShaM.ComputeHash(sBytes))
        sVal = "KsHttpAuth " & Convert.ToBase64String((New UnicodeEncoding).GetBytes(_CryptData & UserID)) & sChkStr

      End If
      Return sVal

    Catch ex As System.Exception
      Return String.Empty

    End Try
  End Function

  Public Function CheckAuth(ByVal ChkStr As String, ByVal RefStr As String) As Boolean
    Dim oShaM As SHA1Managed
    Dim sCryptStr As String
    Dim sBytes() As Byte
    Try
      ' If ChkStr and RefStr are both empty, the check passes. A Nothing in only one of them
      ' throws, and the method returns False.
      If String.IsNullOrEmpty(ChkStr) And String.IsNullOrEmpty(RefStr) Then
        Return True
      End If


      oShaM = New SHA1Managed

      sBytes = EncryptDataA((New UnicodeEncoding).GetBytes(RefStr))
      sCryptStr = Convert.ToBase64String(oShaM.ComputeHash(sBytes))

      ' The comparison is ordinal and case-sensitive on the Base64 text.
      Return ChkStr.Equals(sCryptStr)

    Catch ex As System.Exception
      Return False

    End Try
  End Function

  Public Overridable Function EncryptData(ByVal Data() As Byte) As String
    Dim sHash() As Byte
    Dim sManagedHash As SHA1Managed
    Dim sKey() As Byte

    ' Without a name or password, the input is only Base64-encoded and not encrypted.
    If (UserName.Length = 0 Or UserPwd.Length = 0) Then
      Return Convert.ToBase64String(Data)
    Else
      sManagedHash = New SHA1Managed
      sHash = sManagedHash.ComputeHash((New UnicodeEncoding).GetBytes(_UserPwd))

      ' The 20-byte SHA-1 of the UTF-16 password fills bytes 0–19, and its first 12 bytes are
      ' repeated in bytes 20–31, giving a 32-byte key.
      ReDim sKey(31)
      sHash.CopyTo(sKey, 0)
      Array.Copy(sHash, 0, sKey, 20, 12)
      Return Convert.ToBase64String(KsSvrCrypt.EncryptData(Data, sKey))
    End If
  End Function

  ''' <summary>
  ''' Uses the same key as EncryptData but returns raw bytes, and MakeAuthHeader and CheckAuth both
  ''' hash its output.
  ''' </summary>
  Public Overridable Function EncryptDataA(ByVal Data() As Byte) As Byte()
    Dim sHash() As Byte
    Dim sManagedHash As SHA1Managed
    Dim sKey() As Byte

    If (UserName.Length = 0 Or UserPwd.Length = 0) Then
      Return Data
    Else
      sManagedHash = New SHA1Managed
      sHash = sManagedHash.ComputeHash((New UnicodeEncoding).GetBytes(_UserPwd))

      ReDim sKey(31)
      sHash.CopyTo(sKey, 0)
      Array.Copy(sHash, 0, sKey, 20, 12)
      Return KsSvrCrypt.EncryptData(Data, sKey)
    End If
  End Function

  ''' <summary>
  ''' Returns the decrypted bytes as Base64, or "" when decryption throws.
  ''' </summary>
  Public Overridable Function DecryptData(ByVal Data() As Byte) As String
    Dim sHash() As Byte
    Dim sManagedHash As SHA1Managed
    Dim sKey() As Byte

    If (UserName.Length = 0 Or UserPwd.Length = 0) Then
      Return Convert.ToBase64String(Data)
    Else
      sManagedHash = New SHA1Managed
      sHash = sManagedHash.ComputeHash((New UnicodeEncoding).GetBytes(_UserPwd))

      ReDim sKey(31)
      sHash.CopyTo(sKey, 0)
      Array.Copy(sHash, 0, sKey, 20, 12)
      Try
        Return Convert.ToBase64String(KsSvrCrypt.DecryptData(Data, sKey))
      Catch ex As System.Exception
        Return String.Empty
      End Try
    End If
  End Function


  Public Overridable Function DecryptDataA(ByVal Data() As Byte) As Byte()
    Dim sHash() As Byte
    Dim sManagedHash As SHA1Managed
    Dim sKey() As Byte
    Dim sOut() As Byte

    If (UserName.Length = 0 Or UserPwd.Length = 0) Then
      Return Data
    Else
      sManagedHash = New SHA1Managed
      sHash = sManagedHash.ComputeHash((New UnicodeEncoding).GetBytes(_UserPwd))

      ReDim sKey(31)
      sHash.CopyTo(sKey, 0)
      Array.Copy(sHash, 0, sKey, 20, 12)
      Try
        sOut = KsSvrCrypt.DecryptData(Data, sKey)
      Catch ex As System.Exception
        ' A failed decryption yields a zero-length array, not Nothing.
        ReDim sOut(-1)
      End Try
      Return sOut
    End If
  End Function

  ''' <summary>
  ''' The base class adds nothing, so the transport string ends after the Rights line.
  ''' </summary>
  Protected Overridable Function AddDataToTranspStr() As String
    Return String.Empty
  End Function

  ''' <summary>
  ''' The base class ignores trailing data and accepts it.
  ''' </summary>
  Protected Overridable Function AddDataFromTranspStr(ByVal Data As String) As Boolean
    Return True
  End Function

  ''' <summary>
  ''' Parses a MakeAuthHeader value, matching the prefix case-insensitively. For "KsHttpAuth
  ''' X&amp;&amp;CHK=Y", only X is decoded, and its four-character marker is dropped to give the ID;
  ''' a Nothing or malformed header gives "".
  ''' </summary>
  Public Shared Function GetUserIDofHeader(ByVal HdrStr As String) As String
    Dim sRet As String
    Dim sChk As String
    Dim iIdx As Integer
    Try
      If Not HdrStr.Trim.ToLower.StartsWith("KsHttpAuth".ToLower) Then Return String.Empty

      sRet = HdrStr.Trim.Substring("KsHttpAuth".Length).Trim
      If String.IsNullOrEmpty(sRet) Then Return String.Empty
      sChk = String.Empty
      iIdx = sRet.IndexOf("&&CHK=")
      If iIdx > -1 Then
        sChk = sRet.Substring(iIdx + "&&CHK=".Length)
        sRet = sRet.Substring(0, iIdx)
      End If
      sRet = (New UnicodeEncoding).GetString(Convert.FromBase64String(sRet))
      sRet = sRet.Substring(cCRYPTYES.Length)

      Return sRet

    Catch ex As System.Exception
      Return String.Empty

    End Try
  End Function

End Class
