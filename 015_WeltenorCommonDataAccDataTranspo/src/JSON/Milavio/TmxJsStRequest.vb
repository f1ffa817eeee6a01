' Carries two kinds of JSON message between text and typed fields: a request (TmxJsStRequest) and
' an error reply (TmxJsStErrResp). For a request, FromJsonText parses the text with KsJsnParser
' and passes the first parsed item to SetItemDataFromJsnObj. That method always reads three
' routing strings and requires cmd and version. A "Login" command then needs credentials; every
' other command needs myId and session, plus fields that depend on the command and are kept in a
' name-keyed extra-data dictionary. SetJsnObjFromItemData and ToJsonText go the other way, and a
' failed check leaves code 200 and a message in ConvertReturnCode and ConvertReturnMsg. The error
' reply only serializes, writing cmd "Error" and errorMsg.
Imports System

Imports Weltenor.Common.JSON

Imports ObleZa.Common.Json

Namespace JSON.Milavio

  Public Class TmxJsStRequest
    Implements IKsJsnItem
    '
    Private Const cDTEFORMAT As String = "yyyyMMddHHmmss"
    '
    Public Const cNmeCommand As String = "cmd"
    Public Const cNmeVersion As String = "version"
    Public Const cNmeMyId As String = "myId"
    Public Const cNmeSession As String = "session"
    Public Const cNmeUsrNme As String = "username"
    Public Const cNmeUsrPwd As String = "password"
    Public Const cNmeCompID As String = "companyId"
    Public Const cNmeDteFrom As String = "fromDate"
    Public Const cNmeDteTo As String = "toDate"
    Public Const cNmeGroupBy As String = "groupBy"
    '
    Public Const cNmeIDTaxi As String = "taxiID"
    Public Const cNmeIDDrvr As String = "driverID"
    Public Const cNmeIDShft As String = "shiftID"
      '
      Public Const cNmeIDTrip As String = "tripID"
      Public Const cNmeTrpTyp As String = "tripType"
      Public Const cNmeDteStart As String = "startDate"
      Public Const cNmeDteEnd As String = "endDate"
      '
      Public Const cNmeAppPrg As String = "appProg"
      ''' <summary>
      ''' Routing members. SetItemDataFromJsnObj treats them as optional, but SetJsnObjFromItemData
      ''' always writes them.
      ''' </summary>
      Public Const cNmeTmxSvr As String = "TmxRemSvr"
      Public Const cNmeTmxSvrPrg As String = "TmxRemSvrPrg"
    '
    Private _Cmd As String
    Private _Version As Integer
    Private _UserName As String
    Private _PassWord As String
    Private _PwdHash As String
    Private _CompanyID As String
    Private _Session As String
    Private _myID As Integer
    ''' <summary>
    ''' Holds the values that depend on the command, boxed as String, Integer, Boolean or Date. Only
    ''' those four types are written out by SetJsnObjFromItemData, and GetAddData returns a value
    ''' only when its boxed type matches the overload.
    ''' </summary>
    Private _AddData As System.Collections.Generic.Dictionary(Of String, Object)
    Private _TmxRemSvr As String
    Private _TmxRemSvrPrg As String
    Private _AppProg As String
    '
    Private _CnvRetCode As Integer
    Private _CnvRetMsg As String
    '
    Public Sub New()
      '
      _Cmd = String.Empty
      ' A request built in code starts at version 1. When a request is read, the value is replaced
      ' by the required version member.
      _Version = 1
      _UserName = String.Empty
      _PassWord = String.Empty
      _PwdHash = String.Empty
      _CompanyID = String.Empty
      _Session = String.Empty
      _myID = 0
      _AddData = New System.Collections.Generic.Dictionary(Of String, Object)
      _TmxRemSvr = String.Empty
      _TmxRemSvrPrg = String.Empty
      _AppProg = String.Empty
      '
      _CnvRetCode = 0
      _CnvRetMsg = String.Empty
      '
    End Sub
    '
    Public ReadOnly Property ConvertReturnCode As Integer
      Get
        Return _CnvRetCode
      End Get
    End Property
    Public ReadOnly Property ConvertReturnMsg As String
      Get
        Return _CnvRetMsg
      End Get
    End Property
    '
    Public Property Command As String
      Get
        Return _Cmd
      End Get
      Set(value As String)
        ' Concatenating with String.Empty turns Nothing into "" before Trim, so the string setters
        ' never store Nothing and the IsNullOrEmpty tests in SetJsnObjFromItemData only need to
        ' catch empty text.
        _Cmd = (String.Empty + value).Trim()
      End Set
    End Property
    '
    Public Property Version As Integer
      Get
        Return _Version
      End Get
      Set(value As Integer)
        ' Version and myID are stored as given, with no range check. A myID of 0 is later treated
        ' as "not set" and omitted from output.
        _Version = value
      End Set
    End Property
    '
    Public Property UserName As String
      Get
        Return _UserName
      End Get
      Set(value As String)
        _UserName = (String.Empty + value).Trim()
      End Set
    End Property
    '
    Public Property PassWord As String
      Get
        Return _PassWord
      End Get
      Set(value As String)
        _PassWord = (String.Empty + value).Trim()
      End Set
    End Property
    '
    Public Property CompanyID As String
      Get
        Return _CompanyID
      End Get
      Set(value As String)
        _CompanyID = (String.Empty + value).Trim()
      End Set
    End Property
    '
    Public Property Session As String
      Get
        Return _Session
      End Get
      Set(value As String)
        _Session = (String.Empty + value).Trim()
      End Set
    End Property
    Public Property myID As Integer
      Get
        Return _myID
      End Get
      Set(value As Integer)
        _myID = value
      End Set
    End Property
    '
    Public Property TmxRemoteServer As String
      Get
        Return _TmxRemSvr
      End Get
      Set(value As String)
        _TmxRemSvr = (String.Empty + value).Trim()
      End Set
    End Property
    Public Property TmxRemoteSvrPrg As String
      Get
        Return _TmxRemSvrPrg
      End Get
      Set(value As String)
        _TmxRemSvrPrg = (String.Empty + value).Trim()
      End Set
    End Property
    Public Property AppProg As String
      Get
        Return _AppProg
      End Get
      Set(value As String)
        _AppProg = (String.Empty + value).Trim()
      End Set
    End Property
    '
    Public Function SetAddData(ByVal DataName As String, ByVal Value As String) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        '
        If _AddData.ContainsKey(DataName) Then
          ' Stores a value under DataName, replacing any earlier value of any type under that
          ' name, so a repeated name keeps only the last value. A Nothing key makes the Dictionary
          ' throw, and the Catch turns that into a False result.
          _AddData(DataName) = Value
        Else
          _AddData.Add(DataName, Value)
        End If
        '
        xErg = True
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    ''' <summary>
    ''' The value is boxed as Integer, which is the only type the Integer overload of GetAddData
    ''' will return.
    ''' </summary>
    Public Function SetAddData(ByVal DataName As String, ByVal Value As Integer) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        '
        If _AddData.ContainsKey(DataName) Then
          _AddData(DataName) = Value
        Else
          _AddData.Add(DataName, Value)
        End If
        '
        xErg = True
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    ''' <summary>
    ''' The value is boxed as Boolean. SetJsnObjFromItemData writes it with SetValOfObjBool.
    ''' </summary>
    Public Function SetAddData(ByVal DataName As String, ByVal Value As Boolean) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        '
        If _AddData.ContainsKey(DataName) Then
          _AddData(DataName) = Value
        Else
          _AddData.Add(DataName, Value)
        End If
        '
        xErg = True
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    ''' <summary>
    ''' The value is boxed as Date. On output it is formatted with cDTEFORMAT, and on input dates
    ''' are parsed with the same pattern.
    ''' </summary>
    Public Function SetAddData(ByVal DataName As String, ByVal Value As Date) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        '
        If _AddData.ContainsKey(DataName) Then
          _AddData(DataName) = Value
        Else
          _AddData.Add(DataName, Value)
        End If
        '
        xErg = True
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    '
    Public Function GetAddData(ByVal DataName As String, ByRef Value As String) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        ' Value is reset before the lookup, so even a False result leaves the ByRef argument
        ' holding a defined empty string.
        Value = String.Empty
        '
        If _AddData.ContainsKey(DataName) Then
          ' No conversion is done. An entry stored as Integer or Date makes this String overload
          ' return False, not its text.
          If TypeOf (_AddData(DataName)) Is String Then
            Value = _AddData(DataName)
          Else
            Return False
          End If
        Else
          Return False
        End If
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    Public Function GetAddData(ByVal DataName As String, ByRef Value As Date) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        ' This fixed default is what the caller sees whenever the method returns False.
        Value = New Date(1900, 1, 1, 0, 0, 0)
        '
        If _AddData.ContainsKey(DataName) Then
          If TypeOf (_AddData(DataName)) Is Date Then
            ' Only an entry boxed as Date is returned. Dates read from JSON arrive here already
            ' parsed, because SetItemDataFromJsnObj stores them as Date.
            Value = _AddData(DataName)
          Else
            Return False
          End If
        Else
          Return False
        End If
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    Public Function GetAddData(ByVal DataName As String, ByRef Value As Integer) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        ' Reset to 0 before the lookup. A True result with 0 therefore means an entry really held
        ' 0, while a missing or mistyped entry returns False.
        Value = 0
        '
        If _AddData.ContainsKey(DataName) Then
          If TypeOf (_AddData(DataName)) Is Integer Then
            Value = _AddData(DataName)
          Else
            Return False
          End If
        Else
          Return False
        End If
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    Public Function GetAddData(ByVal DataName As String, ByRef Value As Boolean) As Boolean
      '
      Dim xErg As Boolean
      '
      Try
        '
        xErg = True
        ' Reset to False before the lookup, so the return value, not Value, tells a missing entry
        ' from a stored False.
        Value = False
        '
        If _AddData.ContainsKey(DataName) Then
          If TypeOf (_AddData(DataName)) Is Boolean Then
            Value = _AddData(DataName)
          Else
            Return False
          End If
        Else
          Return False
        End If
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    '
    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
      '
      Dim xErg As Boolean
      '
      Try
        '
        Dim xParser As KsJsnParser = New KsJsnParser
        ' On a parse failure the method returns False without touching any field or the conversion
        ' result. On success only item 0 of the parser is used.
        If Not xParser.ParseString(JsnText) Then
          Return False
        End If
        '
        xErg = SetItemDataFromJsnObj(xParser(0))
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    ''' <summary>
    ''' Fills the fields from a parsed object in a fixed order: routing strings, then cmd, then
    ''' version, then either Login credentials or myId and session followed by the command's own
    ''' members. Each required member that is missing stops the method at once with False and code
    ''' 200, so fields read before that point keep their new values.
    ''' </summary>
    Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
      '
      Dim xErg As Boolean
      Dim xJO As KsJsnObject
      Dim cVal As TmxJsonCnvValues
      Dim xFlg As FlgBoolean
      '
      Try
        '
        xErg = True
        ' Clears the previous result first, so ConvertReturnCode and ConvertReturnMsg reflect only
        ' this call.
        ClearCnvRet()
        '
        xJO = Nothing
        '
        If Not (TypeOf JsnObj Is KsJsnObject) Then
          xErg = False
          Return xErg
        End If
        '
        xJO = DirectCast(JsnObj, KsJsnObject)
        '
        cVal = New TmxJsonCnvValues
        ' Each SetAddData result in the non-Login branch is assigned to xFlg.BoolVal. That flag,
        ' created as True with TriggerTrue off, is what that branch returns.
        xFlg = New FlgBoolean(True)
        xFlg.TriggerTrue = False
        '
        With xJO

          ' Item with False yields Nothing for an absent member. Here that is not an error: the
          ' routing strings are just set to empty.
          If .Item(cNmeTmxSvr, False) Is Nothing Then
            TmxRemoteServer = String.Empty
          Else
            TmxRemoteServer = cVal.GetStringOfElement(.Item(cNmeTmxSvr, False))
          End If
          '
          If .Item(cNmeTmxSvrPrg, False) Is Nothing Then
            TmxRemoteSvrPrg = String.Empty
          Else
            TmxRemoteSvrPrg = cVal.GetStringOfElement(.Item(cNmeTmxSvrPrg, False))
          End If
          '
          If .Item(cNmeAppPrg, False) Is Nothing Then
            AppProg = String.Empty
          Else
            AppProg = cVal.GetStringOfElement(.Item(cNmeAppPrg, False))
          End If
          '
          If .Item(cNmeCommand, False) Is Nothing Then
            ' cmd is required and checked before version, so a message missing both reports only
            ' the command.
            SetCnvRet(200, Chr(34) + "Command" + Chr(34) + "-value is missing!")
            xErg = False
            Return xErg
          Else
            ' Assigned to the field directly, without the setter's Trim, so the "Login" test and
            ' the Select cases compare the text exactly as sent.
            _Cmd = cVal.GetStringOfElement(.Item(cNmeCommand, False))
          End If
          '
          If .Item(cNmeVersion, False) Is Nothing Then
            SetCnvRet(200, Chr(34) + "Version" + Chr(34) + "-value is missing!")
            xErg = False
            Return xErg
          Else
            ' The version is read as an integer. Unlike myId, it has no fallback for a value given
            ' as quoted text.
            _Version = cVal.GetIntOfElement(.Item(cNmeVersion, False))
          End If
          '

          If _Cmd = "Login" Then
            '
            If .Item(cNmeUsrNme, False) Is Nothing Then
              ' For Login only username, password and company are checked; myId and session are
              ' not required.
              SetCnvRet(200, Chr(34) + "Username" + Chr(34) + "-value is missing!")
              xErg = False
              Return xErg
            Else
              ' Stored untrimmed through the field. If no companyId member is present, it is split
              ' below.
              _UserName = cVal.GetStringOfElement(.Item(cNmeUsrNme, False))
            End If
            '
            If .Item(cNmeUsrPwd, False) Is Nothing Then
              SetCnvRet(200, Chr(34) + "Password" + Chr(34) + "-value is missing!")
              xErg = False
              Return xErg
            Else
              ' Goes through the PassWord setter, so surrounding spaces are trimmed.
              PassWord = cVal.GetStringOfElement(.Item(cNmeUsrPwd, False))
            End If
            '
            If .Item(cNmeCompID, False) Is Nothing Then
              ' With no companyId member, the company is taken from the user name after the first
              ' '@'. For example, "drv7@4711" gives user "drv7" and company "4711". A trailing '@'
              ' gives an empty company and so the missing-CompanyID failure below.
              Dim xPos As Integer
              xPos = _UserName.IndexOf("@")
              If xPos > -1 Then
                Try
                  _CompanyID = _UserName.Substring(xPos + 1)
                Catch ex As Exception
                  _CompanyID = String.Empty
                End Try
                ' The user name keeps only the text before '@'. With no '@' both fields stay as
                ' they were, and the check below decides.
                _UserName = _UserName.Substring(0, xPos)
              End If
              '
              If String.IsNullOrEmpty(_CompanyID) Then
                SetCnvRet(200, Chr(34) + "CompanyID" + Chr(34) + "-value is missing!")
                xErg = False
                Return xErg
              End If
            Else
              ' An explicit companyId wins, and the user name is then kept whole, including any
              ' '@'.
              CompanyID = cVal.GetStringOfElement(.Item(cNmeCompID, False))
            End If
            '
          Else
            '
            If .Item(cNmeMyId, False) Is Nothing Then
              ' Every command other than Login needs myId and session before its own members are
              ' read.
              SetCnvRet(200, Chr(34) + "Owner-DB-ID" + Chr(34) + "-value is missing!")
              xErg = False
              Return xErg
            Else
              _myID = cVal.GetIntOfElement(.Item(cNmeMyId, False))
              '
              If _myID = 0 Then
                Dim xStr As String
                xStr = cVal.GetStringOfElement(.Item(cNmeMyId, False))
                If Not String.IsNullOrEmpty(xStr) Then
                  Int32.TryParse(xStr, _myID)
                End If
              End If
              '
            End If
            '
            If .Item(cNmeSession, False) Is Nothing Then
              SetCnvRet(200, Chr(34) + "Session" + Chr(34) + "-value is missing!")
              xErg = False
              Return xErg
            Else
              _Session = cVal.GetStringOfElement(.Item(cNmeSession, False))
            End If
            '
            Select Case _Cmd
              '
              Case "MyIncome"
                '
                If .Item(cNmeDteFrom, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "fromDate" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  ' Parsed with cDTEFORMAT and stored as Date under "fromDate", where GetAddData's
                  ' Date overload can read it.
                  xFlg.BoolVal = SetAddData(cNmeDteFrom, cVal.GetDateOfElement(.Item(cNmeDteFrom, False), cDTEFORMAT))
                End If
                '
                If .Item(cNmeDteTo, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "toDate" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeDteTo, cVal.GetDateOfElement(.Item(cNmeDteTo, False), cDTEFORMAT))
                End If
                '
                If .Item(cNmeGroupBy, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "groupBy" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  Dim xGrpStr As String
                  Dim xGrpInt As Integer
                  ' groupBy is first tried as text. For example, "2" parses to 2. -1 is the marker
                  ' for "not parsed", so unparseable text, or a real -1, falls back to
                  ' GetIntOfElement.
                  xGrpStr = cVal.GetStringOfElement(.Item(cNmeGroupBy, False))
                  xGrpInt = -1
                  If Not Int32.TryParse(xGrpStr, xGrpInt) Then
                    xGrpInt = -1
                  End If
                  If xGrpInt <> -1 Then
                    xFlg.BoolVal = SetAddData(cNmeGroupBy, xGrpInt)
                  Else
                    xFlg.BoolVal = SetAddData(cNmeGroupBy, cVal.GetIntOfElement(.Item(cNmeGroupBy, False)))
                  End If
                End If
                '
                '
              Case "TaximeterShifts"
                '
                If .Item(cNmeIDTaxi, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "taxiID" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  ' taxiID is kept as a String in the extra data, so it must be read back with the
                  ' String overload of GetAddData.
                  xFlg.BoolVal = SetAddData(cNmeIDTaxi, cVal.GetStringOfElement(.Item(cNmeIDTaxi, False)))
                End If
                '
              Case "TaximeterDriverShifts"
                '
                If .Item(cNmeIDDrvr, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "driverID" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeIDDrvr, cVal.GetStringOfElement(.Item(cNmeIDDrvr, False)))
                End If
                '
              Case "TaximeterTrips"
                '
                If .Item(cNmeIDTaxi, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "taxiID" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeIDTaxi, cVal.GetStringOfElement(.Item(cNmeIDTaxi, False)))
                End If
                '
                If .Item(cNmeIDShft, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "shiftID" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  Dim xShft As Integer
                  ' A shift id below 1 is re-read as text and parsed. If that parse fails,
                  ' TryParse sets 0, and the value is stored even when it is 0 or negative.
                  xShft = cVal.GetIntOfElement(.Item(cNmeIDShft, False))
                  If xShft < 1 Then
                    Dim xStr As String
                    xStr = cVal.GetStringOfElement(.Item(cNmeIDShft, False))
                    Try
                      Int32.TryParse(xStr, xShft)
                    Catch ex As Exception
                      xShft = 0
                    End Try
                  End If
                  xFlg.BoolVal = SetAddData(cNmeIDShft, xShft)
                End If
                '
              Case "TripMap"
                '
                If .Item(cNmeIDTaxi, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "taxiID" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeIDTaxi, cVal.GetStringOfElement(.Item(cNmeIDTaxi, False)))
                End If
                '
                If .Item(cNmeTrpTyp, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "tripType" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeTrpTyp, cVal.GetStringOfElement(.Item(cNmeTrpTyp, False)))
                End If
                '
                If .Item(cNmeIDTrip, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "tripID" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  ' tripID is taken from GetIntOfElement only, with no fallback for a quoted
                  ' number.
                  xFlg.BoolVal = SetAddData(cNmeIDTrip, cVal.GetIntOfElement(.Item(cNmeIDTrip, False)))
                End If
                '
                If .Item(cNmeDteStart, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "startDate" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeDteStart, cVal.GetDateOfElement(.Item(cNmeDteStart, False), cDTEFORMAT))
                End If
                '
                If .Item(cNmeDteEnd, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "endDate" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeDteEnd, cVal.GetDateOfElement(.Item(cNmeDteEnd, False), cDTEFORMAT))
                End If
                '
              Case "DriverStats"
                '
                If .Item(cNmeDteStart, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "startDate" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  ' DriverStats needs both dates and nothing else beyond myId and session.
                  xFlg.BoolVal = SetAddData(cNmeDteStart, cVal.GetDateOfElement(.Item(cNmeDteStart, False), cDTEFORMAT))
                End If
                '
                If .Item(cNmeDteEnd, False) Is Nothing Then
                  SetCnvRet(200, Chr(34) + "endDate" + Chr(34) + "-value is missing!")
                  xErg = False
                  Return xErg
                Else
                  xFlg.BoolVal = SetAddData(cNmeDteEnd, cVal.GetDateOfElement(.Item(cNmeDteEnd, False), cDTEFORMAT))
                End If
                '
            End Select
            '
            Return xFlg.BoolVal
            '
          End If
          '
        End With
        '
        xJO = Nothing
        '
      Catch ex As Exception
        ' Any exception while reading turns into False. The conversion code keeps whatever was set
        ' before the exception.
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    ''' <summary>
    ''' Writes cmd and version, then the non-empty optional fields, then each extra-data entry in
    ''' dictionary order, then the three routing strings. JsnObj receives the built object only when
    ''' the flag is still True; otherwise it gets Nothing.
    ''' </summary>
    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
      '
      Dim xErg As Boolean
      Dim xOH As TmxJsonObjHandler
      Dim xFlg As FlgBoolean
      Dim xJsnObj As KsJsnObject
      '
      Dim xVal As Object
      Dim xKy As String
      '
      Try
        '
        xJsnObj = New KsJsnObject
        xOH = New TmxJsonObjHandler
        xFlg = New FlgBoolean(True)
        xFlg.TriggerTrue = False
        '
        With xOH
          '
          xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeCommand, Command)
          xFlg.BoolVal = .SetValOfObjInt32(xJsnObj, cNmeVersion, Version)
          '
          If Not (myID = 0) Then
            xFlg.BoolVal = .SetValOfObjInt32(xJsnObj, cNmeMyId, myID)
          End If
          '
          If Not String.IsNullOrEmpty(Session) Then
            xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeSession, Session)
          End If
          '
          If Not String.IsNullOrEmpty(UserName) Then
            xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeUsrNme, UserName)
          End If
          '
          If Not String.IsNullOrEmpty(PassWord) Then
            xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeUsrPwd, PassWord)
          End If
          '
          If Not String.IsNullOrEmpty(CompanyID) Then
            xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeCompID, CompanyID)
          End If
          '
          xVal = Nothing
          ' Each extra-data key becomes a member name. Values of a type other than the four
          ' handled below match no Case and are skipped without affecting the flag.
          For Each xKy In _AddData.Keys
            '
            xVal = _AddData.Item(xKy)
            '
            Select Case True

              Case TypeOf (xVal) Is String
                xFlg.BoolVal = .SetValOfObjString(xJsnObj, xKy, xVal)

              Case TypeOf (xVal) Is Integer
                xFlg.BoolVal = .SetValOfObjInt32(xJsnObj, xKy, xVal)

              Case TypeOf (xVal) Is Boolean
                xFlg.BoolVal = .SetValOfObjBool(xJsnObj, xKy, xVal)

              Case TypeOf (xVal) Is Date
                ' Dates use cDTEFORMAT, which is the pattern SetItemDataFromJsnObj expects when
                ' reading them back.
                xFlg.BoolVal = .SetValOfObjDate(xJsnObj, xKy, cDTEFORMAT, xVal)

            End Select
            '
          Next
          '
          xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeTmxSvr, TmxRemoteServer)
          ' Unlike the credentials, the routing strings are written even when empty.
          xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeTmxSvrPrg, TmxRemoteSvrPrg)
          xFlg.BoolVal = .SetValOfObjString(xJsnObj, cNmeAppPrg, AppProg)
          '
        End With
        '
        If xFlg.BoolVal Then
          JsnObj = xJsnObj
        Else
          JsnObj = Nothing
        End If
        '
        xErg = xFlg.BoolVal
        '
      Catch ex As Exception
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    ''' <summary>
    ''' Builds the object and then delegates to its ToJson. If building fails, JsnText is left as
    ''' the caller passed it; only an exception clears it.
    ''' </summary>
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
      '
      Try
        '
        Dim xJsn As IKsJsnConvert = Nothing
        If SetJsnObjFromItemData(xJsn) Then
          Return xJsn.ToJson(JsnText, WithFormat)
        Else
          Return False
        End If
        '
      Catch ex As Exception
        JsnText = String.Empty
        Return False
      End Try
      '
    End Function
    '
    Private Sub ClearCnvRet()
      ' Zero and an empty message are the "nothing recorded" state that each read starts from.
      _CnvRetMsg = String.Empty
      _CnvRetCode = 0
    End Sub
    ''' <summary>
    ''' Every failure in this class uses code 200; the message names the missing member.
    ''' </summary>
    Private Sub SetCnvRet(ByVal Code As Integer, ByVal Message As String)
      _CnvRetMsg = Message
      _CnvRetCode = Code
    End Sub
    '
  End Class

  ''' <summary>
  ''' An error reply that is only written out. Both reading methods return False without looking at
  ''' their input.
  ''' </summary>
  Public Class TmxJsStErrResp
    Implements IKsJsnItem
    '
    Private _Message As String
    '
    Public Sub New()
      _Message = String.Empty
    End Sub
    ''' <summary>
    ''' The message goes through the ErrMessage setter, so Nothing becomes empty and surrounding
    ''' spaces are trimmed.
    ''' </summary>
    Public Sub New(ByVal Message As String)
      _Message = String.Empty
      ErrMessage = Message
    End Sub
    '
    Public Property ErrMessage As String
      Get
        Return _Message
      End Get
      Set(value As String)
        _Message = (String.Empty + value).Trim()
      End Set
    End Property
    '
    Public Function FromJsonText(ByVal JsnText As String) As Boolean Implements IKsJsnItem.FromJsonText
      ' Parsing is not supported, so this always returns False.
      Return False
    End Function
    Public Function SetItemDataFromJsnObj(ByVal JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetItemDataFromJsnObj
      '
      Return False
      '
    End Function
    ''' <summary>
    ''' Builds an object with exactly two members: cmd set to "Error" and errorMsg set to the
    ''' trimmed message. Intent and Level are set here and again in ToJsonText.
    ''' </summary>
    Public Function SetJsnObjFromItemData(ByRef JsnObj As IKsJsnConvert) As Boolean Implements IKsJsnItem.SetJsnObjFromItemData
      '
      Dim xErg As Boolean
      Dim xJO As KsJsnObject
      '
      Try
        '
        xErg = True
        '
        xJO = New KsJsnObject
        '
        With xJO
          '
          .Intent = 4
          .Level = 0
          '
          .Add(New KsJsnElement("cmd", "Error", ""))
          '
          .Add(New KsJsnElement("errorMsg", ErrMessage, ""))
          '
        End With
        '
        JsnObj = xJO
        '
      Catch ex As Exception
        ' On any exception the caller gets Nothing and False rather than a partly built object.
        JsnObj = Nothing
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    Public Function ToJsonText(ByRef JsnText As String, ByVal WithFormat As Boolean) As Boolean Implements IKsJsnItem.ToJsonText
      '
      Dim xErg As Boolean
      Dim xJsn As IKsJsnConvert
      '
      Try
        '
        xErg = True
        JsnText = String.Empty
        '
        xJsn = Nothing
        If SetJsnObjFromItemData(xJsn) Then
          If TypeOf (xJsn) Is KsJsnObject Then
            ' Serializes only when the built object is a KsJsnObject. Intent and Level are set
            ' again before ToJson, so the output uses these values.
            With DirectCast(xJsn, KsJsnObject)
              .Level = 0
              .Intent = 4
              xErg = .ToJson(JsnText, WithFormat)
            End With
          Else
            JsnText = String.Empty
            xErg = False
          End If
        Else
          ' When building fails, JsnText is left empty, so callers never see stale text with a
          ' False result.
          JsnText = String.Empty
          xErg = False
        End If
        '
      Catch ex As Exception
        JsnText = String.Empty
        xErg = False
      End Try
      '
      Return xErg
      '
    End Function
    '
  End Class

End Namespace
