' Models the user section of a client package as a TLV text element with tag 0x1000. Its value is
' the concatenation of eight child TLVs with tags 0x1001 to 0x1008. MakeValue rebuilds that value
' from the children each time Value is read or ToTLV runs. DecodeData parses a payload back into
' the children when Value is set or after the base FromTLV unwraps the outer TLV. The program
' version is held twice: callers work with VersInfo, and the version child is copied from it on
' encoding and back into it on decoding.
Imports ObleZa.Common.DAP.TLV

Namespace Client
Public Class DAPUser
   Inherits DAPTLVAsciiText

#Region "Fields for the client user information "

   ''' <summary>
   ''' Each child gets its own tag in the constructor, and the public properties read and write the
   ''' children's values directly.
   ''' </summary>
   Private mClsProgID As New DAPTLVAsciiUnicode
   Private mClsProgVers As New DAPTLVAsciiVersionLong
   Private mClsClntID As New DAPTLVAsciiUnicode
   Private mClsUserID As New DAPTLVAsciiUnicode
   Private mClsInstanceID As New DAPTLVAsciiUnicode
   Private mClsSessionID As New DAPTLVAsciiText
   Private mClsTimeStamp As New DAPTLVAsciiDate
   Private mClsLanguageID As New DAPTLVAsciiInteger

   ''' <summary>
   ''' This is the object ProgVers exposes. Its four parts reach mClsProgVers only when MakeValue
   ''' runs, so edits to it take effect at the next encoding.
   ''' </summary>
   Private VersInfo As New DAPVersionLongInfo

#End Region

#Region "Constructor / destructur"

   ''' <summary>
   ''' The tags set here decide which DecodeData case reads each child back, so both must change
   ''' together.
   ''' </summary>
   Public Sub New()
      MyBase.TAGdec = &H1000 '0x1000
      mClsProgID.TAGdec = &H1001 '0x1001
      mClsProgVers.TAGdec = &H1002 '0x1002
      mClsClntID.TAGdec = &H1003 '0x1003
      mClsUserID.TAGdec = &H1004 '0x1004
      mClsInstanceID.TAGdec = &H1005 '0x1005
      mClsSessionID.TAGdec = &H1006 '0x1006
      mClsTimeStamp.TAGdec = &H1007 '0x1007
      mClsLanguageID.TAGdec = &H1008 '0x1008
   End Sub

#End Region

#Region "Overrides and new/shadow functions"

   ''' <summary>
   ''' Resets the base value, every child and the version object.
   ''' </summary>
   Public Overrides Sub Clear()
      MyBase.Clear()
      Me.mClsProgID.Clear()
      Me.mClsProgVers.Clear()
      Me.mClsClntID.Clear()
      Me.mClsUserID.Clear()
      Me.mClsInstanceID.Clear()
      Me.mClsSessionID.Clear()
      Me.VersInfo.Clear()
      Me.mClsTimeStamp.Clear()
      Me.mClsLanguageID.Clear()
   End Sub

   ''' <summary>
   ''' Redeclares the tag as read-only, so code typed as DAPUser can read it but not change it. The
   ''' constructor sets it through MyBase.
   ''' </summary>
   Public Overloads ReadOnly Property TAGdec() As Integer
      Get
         Return MyBase.TAGdec
      End Get
   End Property

   Public Overloads ReadOnly Property TAGhex() As String
      Get
         Return MyBase.TAGhex
      End Get
   End Property

   ''' <summary>
   ''' Reading Value always rebuilds it from the children, so it never lags behind property changes.
   ''' Setting Value parses the new string into the children at once.
   ''' </summary>
   Public Overrides Property Value() As String
      Get
         MyBase.Value = MakeValue()
         Return MyBase.Value
      End Get
      Set(ByVal newValue As String)
         MyBase.Value = newValue
         DecodeData(newValue)
      End Set
   End Property

   Public Overrides Function ToTLV() As String
      MyBase.Value = MakeValue()
      Return MyBase.ToTLV()
   End Function

   ''' <summary>
   ''' The base call unwraps the outer TLV first. Exceptions from DecodeData propagate to the caller
   ''' rather than being reflected in the returned flag.
   ''' </summary>
   Public Overrides Function FromTLV(ByVal Data As String) As Boolean
      Dim flg_Result As Boolean
      flg_Result = MyBase.FromTLV(Data)
      DecodeData(MyBase.Value)
      Return flg_Result
   End Function

#End Region

#Region "Properties"

   Public Property ProgID() As String
      Get
         Return mClsProgID.Value
      End Get
      Set(ByVal newValue As String)
         mClsProgID.Value = newValue
      End Set
   End Property

   Public Property ProgVers() As DAPVersionLongInfo
      Get
         Return VersInfo
      End Get
      Set(ByVal newValue As DAPVersionLongInfo)
         ' Replacing Nothing with an empty version object lets MakeValue always read the four
         ' parts.
         VersInfo = newValue
         If VersInfo Is Nothing Then
            VersInfo = New DAPVersionLongInfo
         End If
      End Set
   End Property

   Public Property ClientID() As String
      Get
         Return mClsClntID.Value
      End Get
      Set(ByVal newValue As String)
         mClsClntID.Value = newValue
      End Set
   End Property

   Public Property UserID() As String
      Get
         Return mClsUserID.Value
      End Get
      Set(ByVal newValue As String)
         mClsUserID.Value = newValue
      End Set
   End Property

   Public Property InstanceID() As String
      Get
         Return mClsInstanceID.Value
      End Get
      Set(ByVal newValue As String)
         mClsInstanceID.Value = newValue
      End Set
   End Property

   Public Property SessionID() As String
      Get
         Return mClsSessionID.Value
      End Get
      Set(ByVal newValue As String)
         mClsSessionID.Value = newValue
      End Set
   End Property

   Public Property TimeStamp() As DateTime
      Get
         Return mClsTimeStamp.Value
      End Get
      Set(ByVal newValue As DateTime)
         mClsTimeStamp.Value = newValue
      End Set
   End Property

   Public Property LanguageID() As Long
      Get
         Return mClsLanguageID.Value
      End Get
      Set(ByVal newValue As Long)
         mClsLanguageID.Value = newValue
      End Set
   End Property

#End Region

#Region "Private methods"

   ''' <summary>
   ''' Dispatches on each child's tag, so children may arrive in any order, and a repeated tag
   ''' overwrites the earlier one. Each factory call returns a new object that replaces the field.
   ''' DirectCast throws InvalidCastException if that object is not the expected TLV type.
   ''' </summary>
   Private Sub DecodeData(ByVal Data As String)
      Dim itlv As New DAPTlvInfo
      Dim iTLVStartPos As Integer = 0
      Dim iNextTLVStartPos As Integer = 0
      Dim Success As Boolean
      Dim SubLen As Integer = 0 'not needded !
      ' Only the session id is reset before parsing. Other children missing from the data keep
      ' their previous values.
      Me.mClsSessionID.Clear() 'The SubTag is optional and must exist more once

      Do While iNextTLVStartPos >= 0   'MS style. For Entitlement of "Secure coding"
         itlv.GetInfos(Data.Substring(iTLVStartPos, 18))

         Select Case itlv.TAGdec
            Case &H1001   'Sub-Tag
               Me.mClsProgID = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiUnicode)

            Case &H1002 'Sub-Tag
               Me.mClsProgVers = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiVersionLong)
               If Success = True Then
                  With Me.VersInfo
                     .Major = mClsProgVers.Major
                     .Minor = mClsProgVers.Minor
                     .Revision = mClsProgVers.Revision
                     .Build = mClsProgVers.Build
                  End With
               End If

            Case &H1003 'Sub-Tag
               Me.mClsClntID = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiUnicode)

            Case &H1004 'Sub-Tag
               Me.mClsUserID = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiUnicode)

            Case &H1005 'Sub-Tag
               Me.mClsInstanceID = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiUnicode)

            Case &H1006 'SubTag
               Me.mClsSessionID = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiText)

            Case &H1007 'SubTag
               Me.mClsTimeStamp = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiDate)

            Case &H1008 'SubTag
               Me.mClsLanguageID = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiInteger)

            ' An unknown child tag aborts decoding, and so does a failed read below; neither is
            ' skipped.
            Case Else
               Throw New GeneralExceptions _
                     .DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" + itlv.TAGhex, _
                                                 "DAPUser.DecodeData")
         End Select

         If Success Then
            iTLVStartPos = iNextTLVStartPos
         Else
            Throw New GeneralExceptions.DAPPackageDecodeException( _
                  "A ""TLV_Factory.GetTLVofStream""-call returned a " & _
                  "failure-value. (TAG: " & itlv.TAGhex & ")", _
                  "DAPUser.DecodeData")
         End If

      Loop

   End Sub

   Private Function MakeValue() As String
      Dim userdata As String
      With Me.mClsProgVers
         .Major = Me.VersInfo.Major
         .Minor = Me.VersInfo.Minor
         .Revision = Me.VersInfo.Revision
         .Build = Me.VersInfo.Build
      End With
      userdata = Me.mClsProgID.ToTLV() & _
                 Me.mClsProgVers.ToTLV() & _
                 Me.mClsClntID.ToTLV() & _
                 Me.mClsUserID.ToTLV() & _
                 Me.mClsInstanceID.ToTLV() & _
                 Me.mClsSessionID.ToTLV() & _
                 Me.mClsTimeStamp.ToTLV() & _
                 Me.mClsLanguageID.ToTLV()

      Return userdata
   End Function

#End Region

End Class
End Namespace
