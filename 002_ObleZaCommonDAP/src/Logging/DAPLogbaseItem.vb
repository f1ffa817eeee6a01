' A serializable log entry stored as a TLV text element with tag 0xFE00. Its value is four child
' TLVs: date 0xF000, entry type 0xF001, log level 0xF002 and message 0xF003. The interface members
' report the entry read-only, while Datum, LogEntryType, EntryLogLevel and EntryMsg change it.
' MakeValue rebuilds the value whenever Value is read or ToTLV runs, and DecodeData replaces the
' children from a payload when Value is set or FromTLV is called.
Imports ObleZa.Common.DAP.TLV

Namespace Logging
<Serializable()> _
Friend Class DAPLogBaseItem
   Inherits DAPTLVAsciiText
   Implements ObleZa.Common.DAP.Interfaces.IDapLogItem

#Region "Privat fields"

   ''' <summary>
   ''' Lives only in memory: MakeValue leaves it out, so decoding does not change it.
   ''' </summary>
   Private mbooIsWritten As Boolean = False

   ''' <summary>
   ''' The defaults are creation time, entry type 0, level 50 and an empty message. These are
   ''' encoded if the caller sets nothing else.
   ''' </summary>
   Private mClsDate As _
    New DAPTLVAsciiDate(Now(), &HF000) '0xf000 (Logg-Date)

   Private mclsEntryType As _
    New DAPTLVAsciiInteger(0, &HF001)

   Private mclsLogLevel As _
    New DAPTLVAsciiInteger(50, &HF002)

   Private mclsMessage As _
    New DAPTLVBase64Unicode("", &HF003)

#End Region

#Region "Constructors"
   Public Sub New()
      MyBase.New()
      MyBase.TAGdec = &HFE00 '&HFE00 (Log-Item)
   End Sub
#End Region

#Region "IDapLogItem member property functions"
   Public ReadOnly Property DapTAG() As Integer _
    Implements DAP.Interfaces.IDapLogItem.DapTAG
      Get
         Return MyBase.TAGdec
      End Get
   End Property

   Public ReadOnly Property [Date]() As Date _
    Implements DAP.Interfaces.IDapLogItem.Date
      Get
         Return Me.mClsDate.Value
      End Get
   End Property

   Public Property EntryIsWritten() As Boolean _
    Implements ObleZa.Common.DAP.Interfaces.IDapLogItem.EntryIsWritten
      Get
         Return Me.mbooIsWritten
      End Get
      Set(ByVal newValue As Boolean)
         Me.mbooIsWritten = newValue
      End Set
   End Property

   Public ReadOnly Property EntryType() As DAP.Interfaces.KsDAPLogEntryType _
    Implements DAP.Interfaces.IDapLogItem.EntryType
      Get
         ' CType does not check that the stored integer is a defined member of the enum.
         Return CType(Me.mclsEntryType.Value, DAP.Interfaces.KsDAPLogEntryType)
      End Get
   End Property

   Public ReadOnly Property LogLevel() As Integer _
    Implements ObleZa.Common.DAP.Interfaces.IDapLogItem.LogLevel
      Get
         Return Me.mclsLogLevel.Value
      End Get
   End Property

   Public ReadOnly Property Message() As String _
    Implements ObleZa.Common.DAP.Interfaces.IDapLogItem.Message
      Get
         Return ("" & Me.mclsMessage.Value)
      End Get
   End Property

   Public Property Datum() As Date
      Get
         Return Me.mClsDate.Value
      End Get
      Set(ByVal newValue As Date)
         Me.mClsDate.Value = newValue
      End Set
   End Property

   Public Property LogEntryType() As DAP.Interfaces.KsDAPLogEntryType
      Get
         Return CType(Me.mclsEntryType.Value, DAP.Interfaces.KsDAPLogEntryType)
      End Get
      Set(ByVal newValue As DAP.Interfaces.KsDAPLogEntryType)
         Me.mclsEntryType.Value = newValue
      End Set
   End Property

   Public Property EntryLogLevel() As Integer
      Get
         Return Me.mclsLogLevel.Value
      End Get
      Set(ByVal newValue As Integer)
         ' Accepts only levels from 1 to 99. For example, 0 or 100 throws and leaves the stored
         ' level unchanged. This check runs only here; DecodeData takes whatever level the data
         ' holds.
         If newValue < 1 Then
            Throw _
             New ArgumentOutOfRangeException("DAPLogBaseItem.EntryLogLevel", _
                                             "Werte kleiner als 1 sind für den LogLevel nicht zulässig")
         ElseIf newValue > 99 Then
            Throw _
             New ArgumentOutOfRangeException("DAPLogBaseItem.EntryLogLevel", _
                                             "Werte größer als 99 sind für den LogLevel nicht zulässig")
         End If
         Me.mclsLogLevel.Value = newValue
      End Set
   End Property

   Public Property EntryMsg() As String
      Get
         Return Me.mclsMessage.Value
      End Get
      Set(ByVal newValue As String)
         ' Concatenating with "" stores an empty string in place of Nothing.
         Me.mclsMessage.Value = ("" & newValue)
      End Set
   End Property

#End Region

#Region "Public overrides and new methods"

   Public Overrides Sub Clear()
      MyBase.Clear()
      Me.mClsDate.Clear()
      Me.mclsEntryType.Clear()
      Me.mclsLogLevel.Clear()
      Me.mclsMessage.Clear()
   End Sub

   ''' <summary>
   ''' Redeclares the tag as read-only for code typed as DAPLogBaseItem. The constructor sets it
   ''' through MyBase.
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
   ''' Reading Value always rebuilds it from the children. Setting Value parses the new string into
   ''' them at once.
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

   Public Overrides Function FromTLV(ByVal Data As String) As Boolean
      Dim flg_Result As Boolean
      ' The base call unwraps the outer TLV first. Exceptions from DecodeData propagate to the
      ' caller rather than being reflected in the returned flag.
      flg_Result = MyBase.FromTLV(Data)
      DecodeData(MyBase.Value)
      Return flg_Result
   End Function

#End Region

#Region "Private methods"

   ''' <summary>
   ''' Nothing is reset before parsing, so children absent from the data keep their previous or
   ''' default values. Children may come in any order, and a repeated tag overwrites the earlier
   ''' one. DirectCast throws InvalidCastException if the factory returns a different TLV type.
   ''' </summary>
   Private Sub DecodeData(ByVal Data As String)
      Dim itlv As New DAPTlvInfo
      Dim iTLVStartPos As Integer = 0
      Dim iNextTLVStartPos As Integer = 0
      Dim Success As Boolean
      Dim SubLen As Integer = 0 'not needded !

      '0xf000 (Logg-Date)
      '0xf001 (EntryType)
      '0xf002 (EntryLevel)
      '0xf003 (EntryMessage)

      Do While iNextTLVStartPos >= 0   'MS style. For Entitlement of "Secure coding"
         ' Each round reads the child's 18-character header at the current position. The loop ends
         ' once the factory call sets the next start position below zero.
         itlv.GetInfos(Data.Substring(iTLVStartPos, 18))

         Select Case itlv.TAGdec
            Case &HF000 '0xf000 (Logg-Date)
               Me.mClsDate = DirectCast _
                  (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                              iNextTLVStartPos, _
                                              Success), DAPTLVAsciiDate)

            Case &HF001 '0xf001 (EntryType)
               Me.mclsEntryType = DirectCast _
                  (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                              iNextTLVStartPos, _
                                              Success), DAPTLVAsciiInteger)

            Case &HF002 '0xf002 (EntryLevel)
               Me.mclsLogLevel = DirectCast _
                  (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                              iNextTLVStartPos, _
                                              Success), DAPTLVAsciiInteger)

            Case &HF003 '0xf003 (EntryMessage)
               Me.mclsMessage = DirectCast _
                  (TLV_Factory.GetTLVofStream(Data, iTLVStartPos, _
                                              iNextTLVStartPos, _
                                              Success), DAPTLVBase64Unicode)

            ' An unknown tag aborts decoding, and so does a failed read below.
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

   ''' <summary>
   ''' Always writes all four children in the fixed order date, type, level, message.
   ''' </summary>
   Private Function MakeValue() As String
      Dim logdata As String
      logdata = Me.mClsDate.ToTLV() & _
                Me.mclsEntryType.ToTLV() & _
                Me.mclsLogLevel.ToTLV() & _
                Me.mclsMessage.ToTLV()
      Return logdata
   End Function

#End Region

End Class
End Namespace
