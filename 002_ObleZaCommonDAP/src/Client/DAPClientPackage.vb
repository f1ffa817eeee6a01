' Builds and parses a framed ASCII client package that carries a user section and a function
' section as TLV text. ToAsciiString joins the two sections' TLV output, hashes it with MD5, and
' places the hash and the body between start and end token lines. ToByteArray turns that string
' into ASCII bytes. FromByteArray decodes bytes and passes them to FromAsciiString, which checks
' the framing and the hash, then walks the body tag by tag and loads each section back into the
' same objects that the User and Function properties expose.
Namespace Client
Public Class DAPClientPackage
   Private Const StartTokken As String = "[KSDAPC]"
   Private Const EndTokken As String = "[/KSDAPC]"

   ''' <summary>
   ''' Both sections are created once and live as long as the package. The properties hand out these
   ''' same instances, so edits made through them appear in the next encoding, and decoding
   ''' overwrites them in place.
   ''' </summary>
   Private mClsUser As New DAPUser
   Private mClsFunction As New DAPfunction

   Public Function ToByteArray() As Byte()
      ' ASCII encoding replaces characters outside the 7-bit range, so such characters do not
      ' survive a round trip.
      Dim ascwork As New System.Text.ASCIIEncoding()
      Return ascwork.GetBytes(Me.ToAsciiString)
   End Function

   Public Function ToAsciiString() As String
      Dim pckg As String = StartTokken
      Dim body As String = Me.mClsUser.ToTLV() & Me.mClsFunction.ToTLV()
      Dim bodyEnc() As Byte
      Dim bodyMd5() As Byte
      Dim asctxt As String

      Dim ascwork As New System.Text.ASCIIEncoding()
      bodyEnc = ascwork.GetBytes(body)
      Dim md5 As _
               New System.Security.Cryptography.MD5CryptoServiceProvider()
      ' The hash covers only the body bytes, not the token or hash lines. FromAsciiString
      ' recomputes it over the same text.
      bodyMd5 = md5.ComputeHash(bodyEnc)
      Dim strHashOfData As String = "$"

      Dim ibyte As Integer
      ' Hex drops leading zeros, so each byte is padded to two uppercase digits: 0x0A gives "A",
      ' which becomes "0A". The 16 MD5 bytes therefore yield "$" followed by 32 characters, the
      ' same form GetHashCodeOfData returns.
      For ibyte = 0 To bodyMd5.GetUpperBound(0)
         asctxt = Hex(bodyMd5(ibyte))
         strHashOfData &= asctxt.PadLeft(2, "0".ToCharArray()(0))
      Next

      ' Joins token, hash, body and end token with CRLF. A body without line breaks gives exactly
      ' four lines, the minimum FromAsciiString accepts.
      pckg = "[KSDAPC]" & ControlChars.CrLf & _
             strHashOfData & ControlChars.CrLf & _
             body & ControlChars.CrLf & _
             EndTokken

      Return pckg
   End Function

   Public Function FromByteArray(ByRef Data() As Byte) As Boolean
      Dim ascwork As New System.Text.ASCIIEncoding()
      Return Me.FromAsciiString(ascwork.GetString(Data))
   End Function

   Public Function FromAsciiString(ByVal Data As String) As Boolean
      Dim strDataPackage() As String
      Dim clsDataOnlyStr As String = ""
      Dim clsTakenHashOfData As String = ""

      ' Removing CR first makes CRLF and bare LF endings split the same way.
      Data = Data.Replace(ControlChars.Cr, "")
      strDataPackage = Split(Data, ControlChars.Lf)
      ' An upper bound of at least 3 means at least four elements: start token, hash, one or more
      ' body lines, and end token.
      If strDataPackage.GetUpperBound(0) < 3 Then
         Throw New GeneralExceptions.DAPPackageStructureException( _
               "Less than 3 lines!", _
               "DAPClientPackage.FromAsciiString")
      End If

      If strDataPackage(0) <> StartTokken Then
         Throw New GeneralExceptions.DAPPackageStructureException( _
               "Wrong starttokken found. Founded tokken: """ & _
               strDataPackage(0) & """", "DAPClientPackage.FromAsciiString")
      End If

      If strDataPackage(strDataPackage.GetUpperBound(0)) <> EndTokken Then
         Throw New GeneralExceptions.DAPPackageStructureException( _
               "Wrong endtokken found. Founded tokken: """ & _
               strDataPackage(strDataPackage.GetUpperBound(0)) & """", _
               "DAPClientPackage.FromAsciiString")
      End If

      ' The received hash is compared as a case-sensitive string, so it must match the "$" plus
      ' uppercase hex form exactly.
      clsTakenHashOfData = strDataPackage(1)

      Dim i As Integer
      ' The lines between the hash and the end token are joined without separators, so line breaks
      ' inside the body are removed before hashing and parsing.
      For i = 2 To strDataPackage.GetUpperBound(0) - 1
         clsDataOnlyStr &= strDataPackage(i)
      Next


      Dim ascwork As New System.Text.ASCIIEncoding()
      Dim calcedHashOfData As String = _
               GetHashCodeOfData(ascwork.GetBytes((clsDataOnlyStr)))
      If calcedHashOfData <> clsTakenHashOfData Then
         Throw New GeneralExceptions.DAPPackageStructureException( _
               "Hashcodes doesn't match! Hashcode found: """ & _
               clsTakenHashOfData & """, hashcode calculated: """ & _
               calcedHashOfData & """", _
               "DAPClientPackage.FromAsciiString")
      End If

      Dim iTLVStartPos As Integer = 0
      Dim iNextTLVStartPos As Integer = 0
      Dim Success As Boolean
      Dim SubLen As Integer = 0 'not needded !
      Dim itlv As New TLV.DAPTlvInfo

      ' Each round reads the 18-character header at the current position to learn the tag. The
      ' loop runs while the factory call leaves a non-negative next start position. If fewer than
      ' 18 characters remain, Substring throws ArgumentOutOfRangeException.
      Do While iNextTLVStartPos >= 0   'MS style. For Entitlement of "Secure coding"
         itlv.GetInfos(clsDataOnlyStr.Substring(iTLVStartPos, 18))

         ' Only tags 0x1000 (user) and 0x1100 (function) are accepted. The factory returns the
         ' section payload and sets iNextTLVStartPos, which becomes the next start position.
         Select Case itlv.TAGdec
            Case &H1000 '0x1000 (Userdata branch)
               Me.mClsUser.FromTLV( _
                     TLV.TLV_Factory.GetDATAofStream(clsDataOnlyStr, _
                                                     iTLVStartPos, _
                                                     iNextTLVStartPos, _
                                                     Success))
               If Not Success Then
                  Throw New GeneralExceptions.DAPPackageDecodeException( _
                        "A ""TLV_Factory.GetTLVofStream""-call returned a " & _
                        "failure-value decoding the ""client user-section"". (TAG: " & _
                        itlv.TAGhex & ")", _
                        "DAPClientPackage.FromAsciiString")
               End If

            Case &H1100 '0x1100 (Functions branch)
               Me.mClsFunction.FromTLV( _
                     TLV.TLV_Factory.GetDATAofStream(clsDataOnlyStr, _
                                                     iTLVStartPos, _
                                                     iNextTLVStartPos, _
                                                     Success))
               If Not Success Then
                  Throw New GeneralExceptions.DAPPackageDecodeException( _
                        "A ""TLV_Factory.GetTLVofStream""-call returned a " & _
                        "failure-value decoding the ""client functions-section"". (TAG: " & _
                        itlv.TAGhex & ")", _
                        "DAPClientPackage.FromAsciiString")
               End If

            Case Else
               Throw New GeneralExceptions.DAPUnexpectedTypeException( _
                     "Unexpected TAG. TAG is 0x" & itlv.TAGhex, _
                     "DAPClientPackage.FromAsciiString")
         End Select

         If Success Then
            iTLVStartPos = iNextTLVStartPos
         Else
            Throw New GeneralExceptions.DAPPackageDecodeException( _
                  "A ""TLV_Factory.GetTLVofStream""-call returned a " & _
                  "failure-value. (TAG: " & itlv.TAGhex & ")", _
                  "DAPClientPackage.FromAsciiString")
         End If
      Loop

      Return True
   End Function

#Region "Properties for the client package user and function objects"
   Public ReadOnly Property User() As DAPUser
      Get
         Return Me.mClsUser
      End Get
   End Property

   Public ReadOnly Property [Function]() As DAPfunction
      Get
         Return Me.mClsFunction
      End Get
   End Property
#End Region

#Region "Private methods"

   ''' <summary>
   ''' Produces the same "$" plus uppercase hex form as ToAsciiString, so the two strings can be
   ''' compared directly.
   ''' </summary>
   Private Function GetHashCodeOfData(ByRef Data() As Byte) As String
      Dim md5 As New System.Security.Cryptography.MD5CryptoServiceProvider()
      Dim MD5Hash1() As Byte = md5.ComputeHash(Data)
      Dim strHashOfData As String = "$"
      Dim asctxt As String
      Dim ibyte As Integer

      For ibyte = 0 To MD5Hash1.GetUpperBound(0)
         asctxt = Hex(MD5Hash1(ibyte))
         strHashOfData &= asctxt.PadLeft(2, "0".ToCharArray()(0))
      Next

      Return strHashOfData
   End Function

#End Region

End Class
End Namespace
