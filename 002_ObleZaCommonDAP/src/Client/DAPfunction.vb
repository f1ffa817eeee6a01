' Models the function section of a client package as a TLV text element with tag 0x1100. Its value
' holds a session id, a crypt type, either a function tag id or a function name, and optionally a
' parameter list (0x1110) and a data block (0x1120). MakeValue builds that value from the children
' whenever Value is read or ToTLV runs. DecodeData resets the children and refills them from a
' payload when Value is set or FromTLV is called. The tag id and the name exclude each other:
' setting one clears the other, and encoding writes only one of them.
Imports ObleZa.Common.DAP.TLV

Namespace Client
Public Class DAPfunction
    Inherits DAPTLVAsciiText

#Region "Types of the subklasses and its private Fields"

   Private mClsSessionID As New DAPTLVAsciiText
   Private mClsCryptType As New DAPTLVAsciiInteger
   Private mclsFctTagId As New DAPTLVAsciiInteger
   Private mClsFctName As New DAPTLVAsciiUnicode
   ''' <summary>
   ''' The parameter list and the data block stay Nothing until they are assigned or decoded. While
   ''' Nothing, that section is left out of the encoding.
   ''' </summary>
   Private mClsParamLst As DAPfParameterList
   Private mClsData As DAPfData

#End Region

#Region "Constructor / destructor"

   ''' <summary>
   ''' These tags are what DecodeData matches to route each child back to its field.
   ''' </summary>
   Public Sub New()
      Me.TAGdec = &H1100 '0x1100
      mClsSessionID.TAGdec = &H1101 '0x1101
      mClsCryptType.TAGdec = &H1102 '0x1102
      mclsFctTagId.TAGdec = &H1103 '0x1103
      mClsFctName.TAGdec = &H1104 '0x1104
      'Let Data be undefiened, cause that means nothing transfert by client
   End Sub

#End Region

#Region "Overrides and shadows"

   ''' <summary>
   ''' Resets the base value and the four scalar children, but leaves ParameterList and fctData
   ''' unchanged.
   ''' </summary>
   Public Overrides Sub Clear()
      MyBase.Clear()
      Me.mClsSessionID.Clear()
      Me.mClsCryptType.Clear()
      Me.mclsFctTagId.Clear()
      Me.mClsFctName.Clear()
   End Sub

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

#End Region

#Region "Properties"

   Public Property fctSessionId() As String
      Get
         Return mClsSessionID.Value
      End Get
      Set(ByVal newValue As String)
         mClsSessionID.Value = newValue
      End Set
   End Property

   Public Property fctCryptType() As Long
      Get
         Return mClsCryptType.Value
      End Get
      Set(ByVal newValue As Long)
         mClsCryptType.Value = newValue
      End Set
   End Property

   Public Property fctTagID() As Long
      Get
         Return mclsFctTagId.Value
      End Get
      Set(ByVal newValue As Long)
         ' The name is cleared because MakeValue writes the name whenever it is non-empty. For
         ' example, fctName "Open" followed by fctTagID 5 leaves only tag id 5 to be encoded under
         ' 0x1103.
         mclsFctTagId.Value = newValue
         Me.mClsFctName.Clear()
      End Set
   End Property
   Public ReadOnly Property fctTagIdIsEmpty() As Boolean
      Get
         Return mclsFctTagId.IsEmpty
      End Get
   End Property

   Public Property fctName() As String
      Get
         Return mClsFctName.Value
      End Get
      Set(ByVal newValue As String)
         ' Clearing the tag id keeps the two identifiers exclusive, so the name alone describes
         ' the function.
         mClsFctName.Value = newValue
         Me.mclsFctTagId.Clear()
      End Set
   End Property
   Public ReadOnly Property fctNameIsEmpty() As Boolean
      Get
         Return mClsFctName.IsEmpty
      End Get
   End Property

   ''' <summary>
   ''' The list is held by reference, so changes made through the returned object appear in the next
   ''' encoding.
   ''' </summary>
   Public Property ParameterList() As DAPfParameterList
      Get
         Return mClsParamLst
      End Get
      Set(ByVal newValue As DAPfParameterList)
         mClsParamLst = newValue
      End Set
   End Property

   Public Property fctData() As DAPfData
      Get
         Return mClsData
      End Get
      Set(ByVal newValue As DAPfData)
         mClsData = newValue
      End Set
   End Property

#End Region

#Region "Publics FromTLV and ToTLV methods"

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

   Public Overrides Function ToTLV() As String
      MyBase.Value = MakeValue()
      Return MyBase.ToTLV()
   End Function

#End Region

#Region "Private methods"

   Private Sub DecodeData(ByVal Data As String)
      Dim itlv As New DAPTlvInfo
      Dim iTLVStartPos As Integer = 0
      Dim iNextTLVStartPos As Integer = 0
      Dim Success As Boolean
      Dim SubLen As Integer = 0 'Dimension not needded !
      ' Resetting everything first means a child absent from the data ends up empty or Nothing
      ' instead of keeping an earlier value.
      Me.mClsSessionID.Clear()
      Me.mClsFctName.Clear()
      Me.mclsFctTagId.Clear()
      Me.mClsCryptType.Clear()
      Me.mClsParamLst = Nothing
      Me.mClsData = Nothing
      Do While iNextTLVStartPos >= 0   'MS style. For Entitlement of "Secure coding"
         ' Each round reads the child's 18-character header at the current position. The loop ends
         ' once the factory call sets the next start position below zero.
         itlv.GetInfos(Data.Substring(iTLVStartPos, 18))

         Select Case itlv.TAGdec
            Case &H1101 '0x1101  'Sub-Tag
               Me.mClsSessionID = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiText)

            Case &H1102 '0x1102 'Sub-Tag
               Me.mClsCryptType = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiInteger)

            Case &H1103 '0x1103 'Sub-Tag
               Me.mclsFctTagId = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiInteger)

            Case &H1104 '0x1104 'SubTag
               Me.mClsFctName = DirectCast _
                          (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                                      iNextTLVStartPos, _
                                                      Success), DAPTLVAsciiUnicode)
            ' For these nested sections the factory returns only the payload, which a new object
            ' then parses. The next start position still comes from the factory call.
            Case &H1110 '0x1110  'Sub-SubTag'
               Me.mClsParamLst = New DAPfParameterList
               Me.mClsParamLst.FromTLV( _
                     TLV_Factory.GetDATAofStream(Data, iTLVStartPos, _
                                                 iNextTLVStartPos, _
                                                 Success))

            Case &H1120 '0x1120 'Sub-SubTag
               Me.mClsData = New DAPfData
               Me.mClsData.FromTLV( _
                     TLV_Factory.GetDATAofStream(Data, iTLVStartPos, _
                                                 iNextTLVStartPos, _
                                                 Success))

            ' An unknown tag aborts decoding, and so does a failed read below.
            Case Else
               Throw New GeneralExceptions _
                     .DAPUnexpectedTypeException("Unexpected TAG. TAG is 0x" + itlv.TAGhex, _
                                                 "DAPfunction.DecodeData")
         End Select

         If Success Then
            iTLVStartPos = iNextTLVStartPos
         Else
            Throw New GeneralExceptions.DAPPackageDecodeException( _
                  "A ""TLV_Factory.GetTLVofStream""-call returned a " & _
                  "failure-value. (TAG: " & itlv.TAGhex & ")", _
                  "DAPfunction.DecodeData")
         End If

      Loop

   End Sub

   ''' <summary>
   ''' The session id and crypt type are always written. When the name is empty, the tag id child is
   ''' written, even if it is empty too.
   ''' </summary>
   Private Function MakeValue() As String
      Dim fctdata As String = _
               Me.mClsSessionID.ToTLV() & _
               Me.mClsCryptType.ToTLV()  'Cipher-CryptType specification child (fix in length and Type)
      If Me.mClsFctName.IsEmpty Then
         fctdata &= Me.mclsFctTagId.ToTLV()   'Function-TagId defined function transfered (fix in length and Type)
      Else
         fctdata &= Me.mClsFctName.ToTLV()    'Function Name defined function transfered (variable in length)
      End If
      If Me.mClsParamLst IsNot Nothing Then   'A ParameterList is nothing, if the function has no parameters.
         fctdata &= Me.mClsParamLst.ToTLV()
      End If
      If Me.mClsData IsNot Nothing Then      'Data is only nothing, if there is no transfert data
         fctdata &= Me.mClsData.ToTLV()
      End If
      Return fctdata
   End Function

#End Region

End Class
End Namespace
