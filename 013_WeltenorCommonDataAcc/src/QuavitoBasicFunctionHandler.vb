' Turns a client's parameter values into the argument array for a function called through
' reflection, and readies the object that runs that function. The constructors store a
' function-info dictionary, database connections, a thread notifier, an event bubbler and two log
' machines in fields. GetWorkClass hands these shared resources to work classes that ask for them.
' The SetParamValues overloads read a type tag. A "0x" or "&H" prefix followed by two hex digits
' picks a TLV binary type; other types are built through the notifier's event and then filled from
' TLV or serialized bytes. A separate structure carries a non-negative return code and a trimmed
' message.
Imports ObleZa.Common.DAP
Imports ObleZa.Common.DAP.TlvBinary.Logging
Imports Weltenor.Common.Threading
Imports ObleZa.Common.DAP.DapBinary.Client
Imports Weltenor.Common.DataAcc.TlvHandling

<QuavitoCodeInfo("John Doe", _
             "2009-11-26", _
             "0.9.2", _
             LastChangeDesc:="Konstruktoren verändert, so daß jetzt mehrere DbConnections übergeben werden können.")> _
Public Class QuavitoBasicFunctionHandler

   Private _FctnInfos As QuavitoFctnInfoDict
   ''' <summary>
   ''' Optional. AddCommon skips logging when this is Nothing, so every constructor except the full
   ''' one leaves common logging off.
   ''' </summary>
   Private _CommonLog As LogMashine
   Private _ExceptLog As LogMashine
   Private _QuavitoDbConn As Weltenor.Common.DataAcc.General.TmxDataConnection
   Private _QuavitoBubbler As QuavitoBaseEventBlubbler
   ''' <summary>
   ''' Only the full constructor sets this. The object-building branches of both SetParamValues
   ''' overloads read and write its members, so those branches need an instance built with that
   ''' constructor.
   ''' </summary>
   Private _QuavitoThrdNotifier As QuavitoThreadNotifyEventClass
   ''' <summary>
   ''' Passed as-is to work classes that report NeedsDbConnection. Only the seven-argument
   ''' constructor fills it.
   ''' </summary>
   Private _DataBaseConnection As Dictionary(Of String, Object)
   Private _LastExcept As Exception
   Private _LastActionLasting As TimeSpan
   Private _LastProcessLasting As TimeSpan
   Private _ProgRetStruct As QuavitoResponseStrct

   ''' <summary>
   ''' Leaves every field Nothing, so GetWorkClass would hand Nothing to any work class that asks
   ''' for a resource.
   ''' </summary>
   Public Sub New()
      MyBase.New()
   End Sub

   Public Sub New(ByVal FctnInfos As QuavitoFctnInfoDict)
      _FctnInfos = FctnInfos
   End Sub

   ''' <summary>
   ''' Sets the function infos and the TMX connection; logs, notifier, bubbler and connection
   ''' dictionary stay Nothing.
   ''' </summary>
   Public Sub New(ByVal FctnInfos As QuavitoFctnInfoDict, _
                  ByVal QuavitoDbConn As Weltenor.Common.DataAcc.General.TmxDataConnection)
      _FctnInfos = FctnInfos
      _QuavitoDbConn = QuavitoDbConn
   End Sub

   Public Sub New(ByVal FctnInfos As QuavitoFctnInfoDict, _
                  ByVal QuavitoDbConn As Weltenor.Common.DataAcc.General.TmxDataConnection, _
                  ByVal BubblerObj As QuavitoBaseEventBlubbler)
      _FctnInfos = FctnInfos
      _QuavitoDbConn = QuavitoDbConn
      _QuavitoBubbler = BubblerObj
   End Sub

   ''' <summary>
   ''' The only constructor that sets every field, including the thread notifier and both logs.
   ''' </summary>
   Public Sub New(ByVal FctnInfos As QuavitoFctnInfoDict, _
                  ByVal DbConn As Dictionary(Of String, Object), _
                  ByVal QuavitoDbConn As Weltenor.Common.DataAcc.General.TmxDataConnection, _
                  ByVal ThreadNotifier As QuavitoThreadNotifyEventClass, _
                  ByVal BubblerObj As QuavitoBaseEventBlubbler, _
                  ByVal CommonLog As LogMashine, _
                  ByVal ErrorLog As LogMashine)
      _FctnInfos = FctnInfos
      _CommonLog = CommonLog
      _ExceptLog = ErrorLog
      _QuavitoDbConn = QuavitoDbConn
      _QuavitoBubbler = BubblerObj
      _DataBaseConnection = DbConn
      _QuavitoThrdNotifier = ThreadNotifier
   End Sub

   ''' <summary>
   ''' Writes one client parameter into FctnParams at the slot given by p.Position. The conversion
   ''' is chosen from the hex tag in cltprm.TargetType.
   ''' </summary>
   Private Sub SetParamValues(ByRef FctnParams() As Object, _
                              ByVal cltprm As fParameter, _
                              ByRef p As Reflection.ParameterInfo, _
                              ByVal ReqFctnNme As String, _
                              ByVal WrkFctn As String)
      Dim paramtp As TlvBinary.KsTlvBinDataTypes
      ' Example: "0x0A" gives Substring(2, 2) = "0A", which parses to byte 10 and is cast to the
      ' enum. Only the two characters after the prefix are read, so "0x0A12" is read the same way.
      If cltprm.TargetType.StartsWith("0x", StringComparison.CurrentCultureIgnoreCase) Or cltprm.TargetType.StartsWith("&H", StringComparison.CurrentCultureIgnoreCase) Then
         Try
            Dim bytval As Byte
            bytval = Byte.Parse(cltprm.TargetType.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
            paramtp = CType(bytval, TlvBinary.KsTlvBinDataTypes)
         Catch ex As Exception
            ' Strings shorter than four characters, non-hex digits and any other parse error all
            ' end up as Unknown, which leads to the Case Else branch.
            paramtp = TlvBinary.KsTlvBinDataTypes.Unknown
         End Try
      Else
         paramtp = TlvBinary.KsTlvBinDataTypes.Unknown
      End If
      ' Date and DateQuavito both produce a .NET Date. Each numeric case asks the parameter for a
      ' typed value through GetTypeSaveValue.
      Select Case paramtp
         Case TlvBinary.KsTlvBinDataTypes.Array
            FctnParams(p.Position) = cltprm.GetValueAsBinary
         Case TlvBinary.KsTlvBinDataTypes.Boolean
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Boolean)()
         Case TlvBinary.KsTlvBinDataTypes.Byte
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Byte)()
         Case TlvBinary.KsTlvBinDataTypes.Date
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Date)()
         Case TlvBinary.KsTlvBinDataTypes.DateQuavito
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Date)()
         Case TlvBinary.KsTlvBinDataTypes.Decimal
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Decimal)()
         Case TlvBinary.KsTlvBinDataTypes.Double
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Double)()
         Case TlvBinary.KsTlvBinDataTypes.UInt32
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of UInteger)()
         Case TlvBinary.KsTlvBinDataTypes.Int32
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Integer)()
         Case TlvBinary.KsTlvBinDataTypes.UInt64
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of ULong)()
         Case TlvBinary.KsTlvBinDataTypes.Int64
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Long)()
         Case TlvBinary.KsTlvBinDataTypes.UInt16
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of UShort)()
         Case TlvBinary.KsTlvBinDataTypes.Int16
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of Short)()
         Case TlvBinary.KsTlvBinDataTypes.StringUC
            FctnParams(p.Position) = cltprm.GetTypeSaveValue(Of String)()
         ' Asks the notifier's event handler to create an object of the type named in TargetType.
         ' If FireEvent returns True, ObjectOfThread holds that new instance, and FromTlv fills it
         ' from the parameter's bytes. If it returns False, the slot is left unchanged.
         Case TlvBinary.KsTlvBinDataTypes.TlvObject
            Dim Notifier As QuavitoThreadNotifyEventClass
            Notifier = _QuavitoThrdNotifier

            Me.AddCommon(New AppLogEntry(KsLogLevel.mess00, _
                                         "Parameterzuordnung (Werte/TLV): """ & _
                                         cltprm.pName & _
                                         """ -> """ & _
                                         ReqFctnNme & """", _
                                         WrkFctn))

            ' ObjectOfThread carries the type name in and the created object out, so it must be
            ' set before FireEvent and read only after it.
            Notifier.ObjectOfThread = cltprm.TargetType
            Notifier.ReqestedAction = "GenerateObjectInstance"
            Notifier.ThreadName = System.Threading.Thread.CurrentThread.Name
            If Notifier.FireEvent Then
               FctnParams(p.Position) = Notifier.ObjectOfThread
               QuavitoTlvHandler.FromTlv(cltprm.GetValueAsBinary, FctnParams(p.Position))
            End If
            ' Clears only the local variable; the shared notifier field is kept for later calls.
            Notifier = Nothing
         ' Untagged or unknown types use the same object creation, but the bytes are filled in
         ' with TmxSerialiser rather than the TLV handler.
         Case Else
            Dim Notifier As QuavitoThreadNotifyEventClass
            Notifier = _QuavitoThrdNotifier

            Me.AddCommon(New AppLogEntry(KsLogLevel.mess00, _
                                         "Parameterzuordnung (Werte/Binär): """ & _
                                         cltprm.pName & _
                                         """ -> """ & _
                                         ReqFctnNme & """", _
                                         WrkFctn))

            Notifier.ObjectOfThread = cltprm.TargetType
            Notifier.ReqestedAction = "GenerateObjectInstance"
            Notifier.ThreadName = System.Threading.Thread.CurrentThread.Name
            If Notifier.FireEvent Then
               FctnParams(p.Position) = Notifier.ObjectOfThread
               If Not Weltenor.Common.Tools.Misc.TmxSerialiser.BytesToObjectEx(cltprm.GetValueAsBinary, FctnParams(p.Position)) Then
               End If
            End If
            Notifier = Nothing
      End Select
   End Sub

   ''' <summary>
   ''' Places one raw data block into the function's data parameter. TargetType is either a hex TLV
   ''' tag or a type name such as "net.int32" or "base64".
   ''' </summary>
   Private Sub SetParamValues(ByRef FctnParams() As Object, _
                              ByVal Params As Reflection.ParameterInfo(), _
                              ByVal Data As Byte(), _
                              ByVal TargetType As String, _
                              ByVal ReqFctnNme As String, _
                              ByVal WrkFctn As String)
      Dim paramtp As TlvBinary.KsTlvBinDataTypes
      Dim fctnindex As Integer = -1
      Dim fctntpindex As Integer = -1
      If TargetType.StartsWith("0x", StringComparison.CurrentCultureIgnoreCase) Or TargetType.StartsWith("&H", StringComparison.CurrentCultureIgnoreCase) Then
         Try
            Dim bytval As Byte
            bytval = Byte.Parse(TargetType.Substring(2, 2), Globalization.NumberStyles.AllowHexSpecifier)
            paramtp = CType(bytval, TlvBinary.KsTlvBinDataTypes)
         Catch ex As Exception
            paramtp = TlvBinary.KsTlvBinDataTypes.Unknown
         End Try
      Else
         paramtp = TlvBinary.KsTlvBinDataTypes.Unknown
      End If

      ' If several parameters carry the same marker attribute, the last one found wins, because
      ' the loop overwrites the index.
      For Each parm As Reflection.ParameterInfo In Params
         If parm.GetCustomAttributes(GetType(QuavitoTfmIsFunctionDataAttribute), True).Length > 0 Then
            fctnindex = parm.Position
         End If
         If parm.GetCustomAttributes(GetType(QuavitoTfmIsFunctionDataTypeAttribute), True).Length > 0 Then
            fctntpindex = parm.Position
         End If
      Next

      ' Without markers, the data goes into the second-to-last slot and the type into the last.
      ' Example: five slots give upper bound 4, so data goes to index 3 and type to index 4.
      ' FctnParams needs at least two slots here.
      If fctnindex = -1 Then fctnindex = FctnParams.GetUpperBound(0) - 1
      If fctntpindex = -1 Then fctntpindex = FctnParams.GetUpperBound(0)

      ' Pre-filled so the data slot holds an empty string if no branch below assigns it, for
      ' example when FireEvent returns False.
      FctnParams(fctnindex) = String.Empty

      Select Case paramtp
         Case TlvBinary.KsTlvBinDataTypes.Array
            ' Array and StringUC store the TLV wrapper object itself; the other TLV cases store
            ' its decoded Value.
            FctnParams(fctnindex) = New TlvBinary.KsTlvBinArray(Data)
         Case TlvBinary.KsTlvBinDataTypes.Boolean
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinBoolean(Data)).Value
         Case TlvBinary.KsTlvBinDataTypes.Byte
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinNative(Of Byte)(Data)).Value
         Case TlvBinary.KsTlvBinDataTypes.Date
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinDate(Data)).Value
         Case TlvBinary.KsTlvBinDataTypes.DateQuavito
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinDateQuavito(Data)).Value
         Case TlvBinary.KsTlvBinDataTypes.Decimal
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinDecimal(Data)).value
         Case TlvBinary.KsTlvBinDataTypes.Double
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinDouble(Data)).value
         Case TlvBinary.KsTlvBinDataTypes.UInt32
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinUInt32(Data)).value
         Case TlvBinary.KsTlvBinDataTypes.Int32
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinInt32(Data)).Value
         Case TlvBinary.KsTlvBinDataTypes.UInt64
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinUInt64(Data)).value
         Case TlvBinary.KsTlvBinDataTypes.Int64
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinInt64(Data)).Value
         Case TlvBinary.KsTlvBinDataTypes.UInt16
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinUInt16(Data)).value
         Case TlvBinary.KsTlvBinDataTypes.Int16
            FctnParams(fctnindex) = (New TlvBinary.KsTlvBinInt16(Data)).Value
         Case TlvBinary.KsTlvBinDataTypes.StringUC
            FctnParams(fctnindex) = New TlvBinary.KsTlvBinUCStr(Data)
         ' Same notifier-based creation as in the other overload, filled from Data by the TLV
         ' handler.
         Case TlvBinary.KsTlvBinDataTypes.TlvObject
            Dim Notifier As QuavitoThreadNotifyEventClass
            Notifier = _QuavitoThrdNotifier

            Me.AddCommon(New AppLogEntry(KsLogLevel.mess00, _
                                         "Parameterzuordnung (Werte/TLV): ""Funktionsdaten"" -> """ & _
                                         ReqFctnNme & _
                                         """", _
                                         WrkFctn))

            Notifier.ObjectOfThread = TargetType
            Notifier.ReqestedAction = "GenerateObjectInstance"
            Notifier.ThreadName = System.Threading.Thread.CurrentThread.Name
            If Notifier.FireEvent Then
               FctnParams(fctnindex) = Notifier.ObjectOfThread
               QuavitoTlvHandler.FromTlv(Data, FctnParams(fctnindex))
            End If
            Notifier = Nothing
         Case Else
            ' Untagged TargetType is matched as a name, case-insensitively through ToLower.
            Select Case TargetType.ToLower
               ' Only these three names also write the lower-cased type name into the type slot;
               ' every other branch leaves that slot as it was.
               Case "bytearray", "tlvserial", "binserial"
                  FctnParams(fctnindex) = Data
                  FctnParams(fctntpindex) = TargetType.ToLower
               Case "net.byte", "byte"
                  ' Takes only the first byte, and throws on an empty array.
                  FctnParams(fctnindex) = Data(0)
               Case "net.bool"
                  FctnParams(fctnindex) = BitConverter.ToBoolean(Data, 0)
               Case "net.date"
                  ' Reads eight bytes as the Int64 form produced by Date.ToBinary, which holds
                  ' both ticks and DateTimeKind.
                  FctnParams(fctnindex) = Date.FromBinary(BitConverter.ToInt64(Data, 0))
               Case "net.decimal"
                  ' Rebuilds a Decimal from bytes 0 to 15 as four Int32 values, in the order
                  ' Decimal.GetBits returns them. Data shorter than 16 bytes, or invalid flag
                  ' bits, falls back to zero.
                  Try
                     Dim bts(0 To 3) As Integer
                     Dim i As Integer
                     For i = 0 To 3
                        bts(i) = BitConverter.ToInt32(Data, i * 4)
                     Next
                     FctnParams(fctnindex) = New Decimal(bts)
                  Catch ex As Exception
                     FctnParams(fctnindex) = New Decimal
                  End Try
               Case "net.double"
                  ' BitConverter reads from offset 0 in machine byte order and ignores extra
                  ' bytes. Data that is too short throws, and these cases do not catch it.
                  FctnParams(fctnindex) = BitConverter.ToDouble(Data, 0)
               Case "net.single"
                  FctnParams(fctnindex) = BitConverter.ToSingle(Data, 0)
               Case "net.int16"
                  FctnParams(fctnindex) = BitConverter.ToInt16(Data, 0)
               Case "net.uint16"
                  FctnParams(fctnindex) = BitConverter.ToUInt16(Data, 0)
               Case "net.int32"
                  FctnParams(fctnindex) = BitConverter.ToInt32(Data, 0)
               Case "net.uint32"
                  FctnParams(fctnindex) = BitConverter.ToUInt32(Data, 0)
               Case "net.int64"
                  FctnParams(fctnindex) = BitConverter.ToInt64(Data, 0)
               Case "net.uint64"
                  FctnParams(fctnindex) = BitConverter.ToUInt64(Data, 0)
               Case "net.stringuc"
                  ' UnicodeEncoding decodes UTF-16 little-endian bytes.
                  FctnParams(fctnindex) = (New System.Text.UnicodeEncoding).GetString(Data)
               Case "net.stringasc", "ascii"
                  FctnParams(fctnindex) = (New System.Text.ASCIIEncoding).GetString(Data)
               Case "net.stringutf7"
                  FctnParams(fctnindex) = (New System.Text.UTF7Encoding).GetString(Data)
               Case "net.stringutf8"
                  FctnParams(fctnindex) = (New System.Text.UTF8Encoding).GetString(Data)
               Case "base64"
                  ' Encodes the bytes into a Base64 string, so the parameter receives text rather
                  ' than decoded bytes.
                  FctnParams(fctnindex) = Convert.ToBase64String(Data)
               ' Any other name is treated as a type name and sent to the notifier for object
               ' creation and deserialization.
               Case Else
                  Dim Notifier As QuavitoThreadNotifyEventClass
                  Notifier = _QuavitoThrdNotifier

                  Me.AddCommon(New AppLogEntry(KsLogLevel.mess00, _
                                               "Parameterzuordnung (Werte/Binär): ""Funktionsdaten"" -> """ & _
                                               ReqFctnNme & _
                                               """", _
                                               WrkFctn))
                  Notifier.ObjectOfThread = TargetType
                  Notifier.ReqestedAction = "GenerateObjectInstance"
                  Notifier.ThreadName = System.Threading.Thread.CurrentThread.Name
                  If Notifier.FireEvent Then
                     FctnParams(fctnindex) = Notifier.ObjectOfThread
                     If Not Weltenor.Common.Tools.Misc.TmxSerialiser.BytesToObjectEx(Data, FctnParams(fctnindex)) Then
                     End If
                  End If
                  Notifier = Nothing
            End Select
      End Select
   End Sub

   Public ReadOnly Property LastException() As Exception
      Get
         Return _LastExcept
      End Get
   End Property

   Public ReadOnly Property LastActionLasting() As TimeSpan
      Get
         Return _LastActionLasting
      End Get
   End Property

   Public ReadOnly Property LastProcessLasting() As TimeSpan
      Get
         Return _LastProcessLasting
      End Get
   End Property

   ''' <summary>
   ''' QuavitoResponseStrct is a structure, so callers get a copy; changing the copy does not change
   ''' the stored response.
   ''' </summary>
   Public ReadOnly Property LastProgResponse() As QuavitoResponseStrct
      Get
         Return _ProgRetStruct
      End Get
   End Property

   ''' <summary>
   ''' Gets the instance from FktInf.GetMemberClass and returns it whether or not it is a Quavito
   ''' function class. IsQuavitoFktn tells the caller which case applies. For interface
   ''' implementers, each Needs/Has pair decides whether the matching field is assigned. Resources
   ''' the class already holds are never overwritten.
   ''' </summary>
   <QuavitoCodeInfo("John Doe", "2009-11-24", "0.1.1")> _
   Protected Overridable Function GetWorkClass(ByVal FktInf As QuavitoFctnInfoItem, _
                                               ByRef IsQuavitoFktn As Boolean) As Object
      Dim WorkClass As Object = FktInf.GetMemberClass()
      Dim FctnInterface As System.Type
      If WorkClass Is Nothing Then
         GetWorkClass = Nothing
         IsQuavitoFktn = False
      Else
         ' The interface is looked up by its full name string. If that namespace or name changes,
         ' matching classes are treated as non-Quavito and receive no resources.
         FctnInterface = WorkClass.GetType.GetInterface("Weltenor.Common.DataAcc.IQuavitoFunctionClass")
         If Not FctnInterface Is Nothing Then
            IsQuavitoFktn = True
            Dim FctnClass As IQuavitoFunctionClass = CType(WorkClass, IQuavitoFunctionClass)

            With FctnClass
               ' The injected value can be Nothing when the constructor used did not set the
               ' matching field.
               If .NeedsCommonLog Then
                  If Not .HasCommonLog Then
                     .CommonLog = _CommonLog
                  End If
               End If
               If .NeedsDbConnection Then
                  If Not .HasDbConnection Then
                     .DataBaseConnection = _DataBaseConnection
                  End If
               End If
               If .NeedsEventBubbler Then
                  If Not .HasEventBubbler Then
                     .EventBubbler = _QuavitoBubbler
                  End If
               End If
               If .NeedsExceptLog Then
                  If Not .HasExceptLog Then
                     .ExceptLog = _ExceptLog
                  End If
               End If
               If .NeedsTmxDbConn Then
                  If Not .HasTmxDbConn Then
                     .TmxDbConn = _QuavitoDbConn
                  End If
               End If

            End With
         Else
            IsQuavitoFktn = False
         End If
         GetWorkClass = WorkClass
      End If
   End Function

   ''' <summary>
   ''' Wraps a bare exception at level mess10, prefixes its message, and passes it to the entry
   ''' overload.
   ''' </summary>
   Private Sub AddError(ByVal Except As Exception)
      Me.AddError(New AppLogExceptEntry(KsLogLevel.mess10, _
                                        "Internal Message: " & Except.Message, _
                                        Except, _
                                        "For details look at internal exception"))
   End Sub

   ''' <summary>
   ''' Entries are dropped silently when no exception log was given.
   ''' </summary>
   Private Sub AddError(ByVal ErrLogItem As AppLogExceptEntry)
      If Me._ExceptLog IsNot Nothing Then Me._ExceptLog.Enqueue(ErrLogItem)
   End Sub

   Private Sub AddCommon(ByVal CmmLogItem As LogBasic)
      If _CommonLog IsNot Nothing Then _CommonLog.Enqueue(CmmLogItem)
   End Sub

End Class

''' <summary>
''' A serializable pair of return code and message. Its constructors go through the property
''' setters, so the same checks apply. The language's default value gives code 0 and message
''' Nothing, because that path skips the setters.
''' </summary>
<Serializable()> _
<QuavitoCodeInfo("John Doe", "2009-11-27", "0.3.0")> _
Public Structure QuavitoResponseStrct
   Private _RetCode As Integer
   Private _RetMsg As String

   Public Sub New(ByVal RetCode As Integer)
      ' A negative RetCode makes the constructor itself throw.
      ReturnCode = RetCode
      ReturnMessage = "OK"
   End Sub

   Public Sub New(ByVal RetMsg As String)
      ReturnCode = 0
      ReturnMessage = RetMsg
   End Sub

   Public Sub New(ByVal RetCode As Integer, _
                  ByVal RetMsg As String)
      ReturnCode = RetCode
      ReturnMessage = RetMsg
   End Sub

   Public Property ReturnCode() As Integer
      Get
         Return _RetCode
      End Get
      Set(ByVal value As Integer)
         ' Example: -1 throws ArgumentOutOfRangeException; 0 and any positive value are stored.
         If value < 0 Then
            Throw New ArgumentOutOfRangeException("Returncode", value, "Wert darf nicht kleiner Null sein!")
         Else
            _RetCode = value
         End If
      End Set
   End Property

   Public Property ReturnMessage() As String
      Get
         Return _RetMsg
      End Get
      Set(ByVal value As String)
         ' Concatenating with String.Empty turns Nothing into "" before Trim, so a set message is
         ' never Nothing. For example, "  OK " becomes "OK".
         _RetMsg = (String.Empty & value).Trim
      End Set
   End Property

End Structure
