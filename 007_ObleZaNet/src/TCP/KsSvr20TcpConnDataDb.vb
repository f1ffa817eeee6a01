' Holds the settings of one TCP or HTTP connection (host, port, TLS choice, timeouts, ping values,
' buffer sizes and user credentials) and moves them between this object and four forms: a binary
' data row, the current row of a database reader, a line-based "Name:value" text that may be
' wrapped in Base64, and a file holding that text. Every load path first calls Reset to restore
' the field defaults. Most recognised values then pass through the property setters, which trim
' strings and clamp numbers, so loaded values obey the same limits as direct assignment.
' Subclasses extend the text form through the FromInhSerialStr and ToInhSerialStr hooks.
' GetHttpURL, GetCodedUserAuth and RemoteEndpoint derive request values from whatever settings are
' loaded.
Imports System.Text
Imports ObleZa.Common20
Imports ObleZa.Common20.BinData
Imports ObleZa.Common20.RegEdit
Imports ObleZa.Common20.FileHandling

Namespace TCP

    ''' <summary>
    ''' Each From... load starts from defaults rather than from the previous values. Keys missing
    ''' from the input therefore end up at their defaults, not at what an earlier load or assignment
    ''' left behind.
    ''' </summary>
    Public Class KsSvr20TcpConnDataDb
        Implements IKsTcpConnData
        Implements ObleZa.Common20.Data.IKsSerialString

        Private Const cFleExt As String = ".KSCI"

        ''' <summary>
        ''' Key names shared by all load paths. The text form writes them exactly as spelled and
        ''' matches them at the start of a line, ignoring case. FromRow and FromDbData compare them
        ''' lowercased with field or column names and also accept the short aliases listed in those
        ''' methods.
        ''' </summary>
        Private Const cPrmCnnNme As String = "ConnName"
        Private Const cPrmHost As String = "Host"
        Private Const cPrmPort As String = "Port"
        Private Const cPrmUseSSL As String = "UseSSL"

        Private Const cPrmLinger As String = "LingerTime"

        Private Const cPrmRecTO As String = "ReceiveTimeOut"
        Private Const cPrmRecDTO As String = "ReceiveDataTimeOut"
        Private Const cPrmRecATO As String = "RecAnswerTimeOut"
        Private Const cPrmActnTO As String = "ActionTimeOut"
        Private Const cPrmSndTO As String = "SendTimeOut"
        Private Const cPrmCnnTO As String = "ConnTimeOut"

        Private Const cPrmBaseLink As String = "BaseLink"

        Private Const cPrmReconn As String = "AutoReconn"
        Private Const cPrmInfoInterv As String = "ReqInterv"
        Private Const cPrmUserName As String = "UserName"
        Private Const cPrmUserPwd As String = "UserPwd"
        Private Const cPrmUseAuth As String = "UseAuthData"
        Private Const cPrmCnnDura As String = "ConnDuration"
        Private Const cPrmCnnChkTyp As String = "ConnCheckType"
        Private Const cPrmCnnTlsType As String = "ConnTlsType"
        Private Const cPrmCnnChkCertRevoc As String = "ConnChkCertRevoc"

        Private Const cPrmRecPingTO As String = "ReceivePingTimeOut"
        Private Const cPrmRecPingDTO As String = "ReceiveDataPingTimeOut"
        Private Const cPrmRecPingATO As String = "RecAnswerPingTimeOut"
        Private Const cPrmSndPingTO As String = "SendPingTimeOut"
        Private Const cPrmPingInterv As String = "PingInterv"

        ''' <summary>
        ''' Two spellings of the receive-buffer key. ToSerialString writes only the "ReceiveBufferv"
        ''' form, and FromSerialString reads only that form. FromRow and FromDbData accept either
        ''' spelling, plus "BffSzeRec".
        ''' </summary>
        Private Const cPrmPrgSndBffSize As String = "SendBuffer"
        Private Const cPrmPrgRecBffSize As String = "ReceiveBufferv"
        Private Const cPrmPrgRecBffSze2 As String = "ReceiveBuffer"


        Protected _RegHld As KsRegEdit = New KsRegEdit
        ''' <summary>
        ''' The field initialisers are the defaults, and Reset repeats the same values. A changed
        ''' default must be changed in both places, or a newly constructed object and a reloaded one
        ''' will differ.
        ''' </summary>
        Protected _ConnName As String = String.Empty
        Protected _UserPwd As String = String.Empty
        Protected _Host As String = String.Empty
        ''' <summary>
        ''' Port 0 means no port is set. GetHttpURL then substitutes 80 or 443, while RemoteEndpoint
        ''' shows it as 0.
        ''' </summary>
        Protected _Port As Int32 = 0
        Protected _UseSSl As Boolean = False
        Protected _Linger As Int32 = 0
        Protected _RecTO As Int32 = 3000
        Protected _RecDTO As Int32 = 250
        ''' <summary>
        ''' This default is above the floor of 1000 that the TimeOutReceiveAnswer setter enforces.
        ''' </summary>
        Protected _RecATO As Int32 = 15000
        Protected _ActnTO As Int32 = 120
        Protected _SndTO As Int32 = 3000
        Protected _CnnTO As Int32 = 2000
        Protected _BaseLink As String = String.Empty
        Protected _Reconn As Boolean = False
        Protected _InfoInterv As Int32 = 0
        Protected _UserName As String = String.Empty
        Protected _UseAuth As Boolean = True
        Protected _CnnDura As Int32 = 0
        Protected _ConnCheckType As Int32 = 0
        Protected _ConnTlsType As KsTcpTlsTypes = KsTcpTlsTypes.TLS
        Protected _ConnChkCertRevoc As Boolean = True

        Protected _RecPingTO As Int32 = 1000
        Protected _RecPingDTO As Int32 = 250
        Protected _RecPingATO As Int32 = 1000
        Protected _SndPingTO As Int32 = 1500
        ''' <summary>
        ''' An interval of 0 switches automatic pinging off, as reported by PingAuto.
        ''' </summary>
        Protected _PingInterv As Int32 = 0

        ''' <summary>
        ''' Both buffer defaults of 10240 lie above the 1024 lower bound that the buffer setters
        ''' apply.
        ''' </summary>
        Protected _BffSizeSnd As Int32 = 10240
        Protected _BffSizeRec As Int32 = 10240

        ''' <summary>
        ''' Closes the writer in FileSave and the reader in FileRead, from their Finally blocks.
        ''' </summary>
        Private _FH As FileHelp = New FileHelp

        Public Property ConnName As String
            Get
                Return _ConnName
            End Get
            Set(ByVal Value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string, so Trim is
                ' never called on Nothing. The other string setters use the same pattern.
                _ConnName = (String.Empty & Value).Trim
            End Set
        End Property

        Public Property TcpConnCheckType As Int32
            Get
                Return _ConnCheckType
            End Get
            Set(ByVal Value As Int32)
                ' No range check: any integer is stored, and written back by ToSerialString
                ' unchanged.
                _ConnCheckType = Value
            End Set
        End Property

        Public Property TcpConnTlsType As KsTcpTlsTypes
            Get
                Return _ConnTlsType
            End Get
            Set(ByVal Value As KsTcpTlsTypes)
                _ConnTlsType = Value
            End Set
        End Property
        Public Property TcpConnChkCertRevoc As Boolean
            Get
                Return _ConnChkCertRevoc
            End Get
            Set(ByVal value As Boolean)
                _ConnChkCertRevoc = value
            End Set
        End Property

        Public Property ConnDuration As Int32 Implements IKsTcpConnData.ConnDuration
            Get
                Return _CnnDura
            End Get
            Set(ByVal value As Int32)
                ' Negative durations are stored as 0. Most timeout setters below use the same
                ' lower bound of 0.
                If value < 0 Then value = 0
                _CnnDura = value
            End Set
        End Property

        Public Property Host As String Implements IKsTcpConnData.Host
            Get
                Return _Host
            End Get
            Set(ByVal Value As String)
                _Host = (String.Empty & Value).Trim
            End Set
        End Property

        Public ReadOnly Property PingAuto As Boolean Implements IKsTcpConnData.PingAuto
            Get
                ' Derived rather than stored: it is True exactly when PingIntervall is positive.
                ' Setting the interval to 0, or to a negative value (which the setter turns into
                ' 0), switches it off.
                Return (_PingInterv > 0)
            End Get
        End Property

        Public Property PingIntervall As Int32
            Get
                Return _PingInterv
            End Get
            Set(value As Int32)
                If value < 0 Then value = 0
                _PingInterv = value
            End Set
        End Property

        Public Property Port As Int32 Implements IKsTcpConnData.Port
            Get
                Return _Port
            End Get
            Set(ByVal Value As Int32)
                ' Clamped into the TCP port range 0 to 65535. For example, 70000 becomes 65535 and
                ' -1 becomes 0.
                If Value < 0 Then
                    Value = 0
                ElseIf Value > 65535 Then
                    Value = 65535
                End If
                _Port = Value
            End Set
        End Property

        Public Property UseSSL As Boolean Implements IKsTcpConnData.UseSSL
            Get
                Return _UseSSl
            End Get
            Set(ByVal Value As Boolean)
                _UseSSl = Value
            End Set
        End Property

        Public Property TimeOutConnect As Int32 Implements IKsTcpConnData.TimeOutConnect
            Get
                Return _CnnTO
            End Get
            Set(ByVal Value As Int32)
                If Value < 0 Then Value = 0
                _CnnTO = Value
            End Set
        End Property

        Public Property TimeOutSend As Int32 Implements IKsTcpConnData.TimeOutSend
            Get
                Return _SndTO
            End Get
            Set(ByVal Value As Int32)
                If Value < 0 Then Value = 0
                _SndTO = Value
            End Set
        End Property

        Public Property TimeOutReceive As Int32 Implements IKsTcpConnData.TimeOutReceive
            Get
                Return _RecTO
            End Get
            Set(ByVal Value As Int32)
                If Value < 0 Then Value = 0
                _RecTO = Value
            End Set
        End Property

        Public Property TimeOutReceiveData As Int32 Implements IKsTcpConnData.TimeOutReceiveData
            Get
                Return _RecDTO
            End Get
            Set(ByVal Value As Int32)
                If Value < 0 Then Value = 0
                _RecDTO = Value
            End Set
        End Property
        Public Property TimeOutReceiveAnswer As Int32
            Get
                Return _RecATO
            End Get
            Set(ByVal Value As Int32)
                ' The floor here is 1000, not 0. A loaded value of 500 is stored as 1000.
                If Value < 1000 Then Value = 1000
                _RecATO = Value
            End Set
        End Property

        Public Property TimeoutAction As Int32 Implements IKsTcpConnData.TimeoutAction
            Get
                Return _ActnTO
            End Get
            Set(ByVal Value As Int32)
                ' At least 1, so a 0 or negative value from any source is stored as 1.
                If Value < 1 Then Value = 1
                _ActnTO = Value
            End Set
        End Property

        Public Property TimeOutPingSend As Int32
            Get
                Return _SndPingTO
            End Get
            Set(ByVal value As Int32)
                If value < 0 Then value = 0
                _SndPingTO = value
            End Set
        End Property
        Public Property TimeOutPingReceive As Int32 Implements IKsTcpConnData.TimeOutPingReceive
            Get
                Return _RecPingTO
            End Get
            Set(ByVal value As Int32)
                If value < 0 Then value = 0
                _RecPingTO = value
            End Set
        End Property
        Public Property TimeOutReceivePingData As Int32
            Get
                Return _RecPingDTO
            End Get
            Set(ByVal value As Int32)
                If value < 0 Then value = 0
                _RecPingDTO = value
            End Set
        End Property
        Public Property TimeOutReceivePingAnswer As Int32
            Get
                Return _RecPingATO
            End Get
            Set(ByVal value As Int32)
                ' Same floor of 1000 as TimeOutReceiveAnswer. The other ping timeouts only refuse
                ' negatives.
                If value < 1000 Then value = 1000
                _RecPingATO = value
            End Set
        End Property

        Public Property LingerTime As Int32 Implements IKsTcpConnData.LingerTime
            Get
                Return _Linger
            End Get
            Set(ByVal Value As Int32)
                If Value < 0 Then Value = 0
                _Linger = Value
            End Set
        End Property

        Public Property AutoReconn As Boolean Implements IKsTcpConnData.AutoReconn
            Get
                Return _Reconn
            End Get
            Set(ByVal Value As Boolean)
                _Reconn = Value
            End Set
        End Property

        Public Property InfoInterv As Int32
            Get
                Return _InfoInterv
            End Get
            Set(ByVal Value As Int32)
                If Value < 0 Then Value = 0
                _InfoInterv = Value
            End Set
        End Property

        Public Property HttpBaseLink As String
            Get
                Return _BaseLink
            End Get
            Set(ByVal Value As String)
                ' The stored link may start with a slash; GetHttpURL strips one leading slash when
                ' it builds the URL.
                _BaseLink = (String.Empty & Value).Trim
            End Set
        End Property

        Public ReadOnly Property RemoteEndpoint As String
            Get
                ' Plain "host:port" text built from the properties, with no default port applied.
                ' For example, Host "srv" and Port 0 give "srv:0".
                Return Host & ":" & Port.ToString
            End Get
        End Property

        Public Property UserName As String
            Get
                Return _UserName
            End Get
            Set(ByVal Value As String)
                _UserName = (String.Empty & Value).Trim
            End Set
        End Property

        Public Property UserPwd As String
            Get
                Return _UserPwd
            End Get
            Set(ByVal Value As String)
                ' Trimmed like the other strings, so leading or trailing spaces in a password are
                ' lost on every assignment, including loads.
                _UserPwd = (String.Empty & Value).Trim
            End Set
        End Property

        Public Property UseAuthData As Boolean
            Get
                Return _UseAuth
            End Get
            Set(ByVal Value As Boolean)
                _UseAuth = Value
            End Set
        End Property

        Public Property SizeSendBuffer As Int32 Implements IKsTcpConnData.SizeSendBuffer
            Get
                Return _BffSizeSnd
            End Get
            Set(ByVal Value As Int32)
                ' Every value below 1024 is raised to 1024 first, so BffSze is at least 1024. Of
                ' the branches below, only the value 1024 itself can match, and it stays 1024.
                ' Worked values: 500 and 0 both store 1024, and 4096 stays 4096.
                If Value < 1024 Then Value = 1024
                Dim BffSze As Int32 = Value
                If BffSze < 1 Then
                    Value = 0
                ElseIf BffSze >= 1 AndAlso BffSze <= 1024 Then
                    Value = 1024
                End If
                _BffSizeSnd = Value
            End Set
        End Property

        Public Property SizeReceiveBuffer As Int32
            Get
                Return _BffSizeRec
            End Get
            Set(ByVal Value As Int32)
                ' Unlike the send buffer, a value of 0 or less stores 0, while 1 through 1024
                ' store 1024. Worked values: -5 gives 0, 500 gives 1024, and 8192 stays 8192.
                Dim BffSze As Int32 = Value
                If BffSze < 1 Then
                    Value = 0
                ElseIf BffSze >= 1 AndAlso BffSze <= 1024 Then
                    Value = 1024
                End If
                _BffSizeRec = Value
            End Set
        End Property

        Public Function GetCodedUserAuth() As String Implements IKsTcpConnData.GetCodedUserAuth
            ' Calls the Overridable overload with mode 0, so a subclass override also changes what
            ' this call returns.
            Return GetCodedUserAuth(0)
        End Function

        Public Overridable Function GetCodedUserAuth(ByVal Mode As Int32) As String Implements IKsTcpConnData.GetCodedUserAuth
            Try
                Dim uaStr As String = String.Empty

                ' Builds an HTTP Basic credential: "Basic " followed by the Base64 of the UTF-8
                ' bytes of "name:password". With UserName "a" and password "b", the text "a:b"
                ' yields "Basic YTpi". Mode 0 and every other mode produce this same form.
                Select Case Mode
                    Case 0
                        uaStr = "Basic " & Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(UserName & ":" & _UserPwd))
                    Case Else
                        uaStr = "Basic " & Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(UserName & ":" & _UserPwd))
                End Select
                Return uaStr

            Catch ex As Exception
                ' Any exception yields an empty string instead of propagating to the caller.
                Return String.Empty
            End Try
        End Function

        Public Function GetHttpURL() As String Implements IKsTcpConnData.GetHttpURL
            Try
                Dim sRet As String = String.Empty

                If UseSSL Then
                    sRet = "HTTPS://"
                Else
                    sRet = "HTTP://"
                End If
                sRet &= Host
                Dim urlPort As Int32 = Port
                ' Port 0 stands for the scheme default: 443 with SSL and 80 without.
                If urlPort = 0 Then
                    If UseSSL Then
                        urlPort = 443
                    Else
                        urlPort = 80
                    End If
                End If
                sRet &= ":" & urlPort.ToString & "/"

                Dim strBaseLink As String = HttpBaseLink
                ' The URL already ends in "/", so one leading slash of the base link is dropped.
                ' Only one is removed, so "//x" still contributes "/x".
                If Not String.IsNullOrEmpty(strBaseLink) Then
                    If strBaseLink.StartsWith("/") Then strBaseLink = strBaseLink.Substring(1)
                End If
                sRet &= strBaseLink

                Return sRet

            Catch ex As Exception
                Return String.Empty
            End Try
        End Function


        ''' <summary>
        ''' Writes the text form to the file, replacing any earlier content. Returns True only when
        ''' a non-empty string came back with IsOk True and was written.
        ''' </summary>
        Public Function FileSave(ByVal File As System.IO.FileInfo, ByVal AsBase64 As Boolean) As Boolean
            Dim ret As Boolean
            Dim sw As IO.StreamWriter = Nothing

            Try
                ret = True

                ' Exit Function skips "Return ret", so the caller receives the function's default
                ' value False; the Finally block still runs.
                If File Is Nothing Then
                    ret = False
                    Exit Function
                End If

                'File Exists
                If File.Exists Then
                    ' An existing file is opened with Truncate and emptied before the text is
                    ' built, so a failed serialization leaves it empty. A missing file first gets
                    ' its directory created if needed.
                    sw = New IO.StreamWriter(File.Open(IO.FileMode.Truncate))
                Else
                    If Not File.Directory.Exists Then File.Directory.Create()
                    sw = File.CreateText
                End If

                Dim fRet As Boolean = False
                ' fRet receives the IsOk flag set by ToSerialString and by the subclass hook
                ' ToInhSerialStr. A False there makes the save fail without writing anything.
                Dim dataString As String = ToSerialString(AsBase64, fRet)
                If (Not String.IsNullOrEmpty(dataString)) And fRet Then
                    sw.Write(dataString)
                Else
                    ret = False
                End If

            Catch ex As Exception
                ret = False
            Finally
                ' Runs on every path, including the early exit, where sw is still Nothing.
                _FH.CloseFile(sw)
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Loads the object from a file written by FileSave, using the same AsBase64 choice. The
        ''' whole file content goes to FromSerialString, which resets every setting, including user
        ''' name and password, before parsing.
        ''' </summary>
        Public Function FileRead(ByVal FI As System.IO.FileInfo, ByVal AsBase64 As Boolean) As Boolean
            Dim ret As Boolean
            Dim sr As IO.StreamReader = Nothing

            Try
                ret = True

                If FI Is Nothing Then
                    ret = False
                    Exit Function
                End If

                ' FileInfo caches its state, so Refresh makes Exists reflect the file as it is now
                ' rather than when FI was created.
                FI.Refresh()
                If Not FI.Exists Then
                    ret = False
                    Exit Function
                End If

                If FI.Exists Then
                    sr = FI.OpenText
                Else
                    ret = False
                    Exit Function
                End If

                Dim serialData As String
                serialData = sr.ReadToEnd()
                ' The result is FromSerialString's own result, including the subclass hook's
                ' answer.
                ret = FromSerialString(serialData, AsBase64)

            Catch
                ' Open or read errors end in False. Errors inside FromSerialString are caught
                ' there and reported through its result.
                ret = False
            Finally
                _FH.CloseFile(sr)
            End Try
            Return ret
        End Function

        ''' <summary>
        ''' Neither applies nor clears user name and password, so the current credentials survive
        ''' this load.
        ''' </summary>
        Public Function FromRow(ByVal Row As BinData.KsBinDataRow) As Boolean
            Return FromRow(Row, False, False, Nothing)
        End Function

        Public Function FromRow(ByVal Row As BinData.KsBinDataRow, ByVal SetUserData As Boolean, ByVal ResetUserData As Boolean) As Boolean
            Return FromRow(Row, SetUserData, ResetUserData, Nothing)
        End Function

        ''' <summary>
        ''' Loads from a binary data row by matching each field's name, ignoring case, against the
        ''' key constants or their short aliases. Unknown names are ignored, and a repeated name
        ''' leaves its last value.
        ''' </summary>
        Public Function FromRow(ByVal Row As BinData.KsBinDataRow, ByVal SetUserData As Boolean, ByVal ResetUserData As Boolean, ByVal CryptDlgt As KsSvr20TcpConnDataPwdDecrptDlgt) As Boolean
            Try
                FromRow = True
                ' Reset runs before the Nothing check, so even a call with no row leaves the
                ' settings at their defaults. ResetUserData decides whether name and password are
                ' cleared too.
                Reset(ResetUserData)

                If Row Is Nothing Then
                    FromRow = False
                    Exit Function
                End If

                ' Count comes from the row viewed as a CollectionBase, while each field is fetched
                ' by index through Field.
                For i As Int32 = 0 To CType(Row, System.Collections.CollectionBase).Count - 1
                    Dim nmValue As KsBinNamedValue = Row.Field(i)
                    Select Case nmValue.Name.ToLower
                        Case cPrmCnnNme.ToLower
                            ' Fields are read as KsBinValue. A field that is not a KsBinValue
                            ' throws, and the outer Catch turns that into False, keeping the
                            ' fields already applied.
                            Me.ConnName = CType(nmValue, KsBinValue).ValueString

                        Case cPrmHost.ToLower
                            Me.Host = CType(nmValue, KsBinValue).ValueString
                        Case cPrmPort.ToLower
                            Me.Port = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmUseSSL.ToLower
                            Me.UseSSL = CType(nmValue, KsBinValue).ValueBool

                        Case cPrmLinger.ToLower
                            Me.LingerTime = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmRecTO.ToLower, "TORec".ToLower
                            Me.TimeOutReceive = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmRecDTO.ToLower, "TORecDta".ToLower
                            Me.TimeOutReceiveData = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmRecATO.ToLower, "TORecAnsw".ToLower
                            Me.TimeOutReceiveAnswer = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmActnTO.ToLower, "TOAction".ToLower
                            Me.TimeoutAction = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmSndTO.ToLower, "TOSend".ToLower
                            Me.TimeOutSend = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmCnnTO.ToLower, "TOConn".ToLower
                            Me.TimeOutConnect = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmBaseLink.ToLower, cPrmBaseLink.ToLower
                            Me.HttpBaseLink = CType(nmValue, KsBinValue).ValueString

                        Case cPrmReconn.ToLower, "ReconnAuto".ToLower
                            Me.AutoReconn = CType(nmValue, KsBinValue).ValueBool

                        Case cPrmInfoInterv.ToLower, "InfoInterv".ToLower
                            Me.InfoInterv = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmUserName.ToLower, "UserNme".ToLower
                            ' User fields are applied only when SetUserData is True; otherwise
                            ' they keep whatever Reset left.
                            If SetUserData Then Me.UserName = CType(nmValue, KsBinValue).ValueString
                        Case cPrmUserPwd.ToLower, cPrmUserPwd.ToLower
                            If SetUserData Then
                                Dim pwd As String = CType(nmValue, KsBinValue).ValueString
                                Dim outPwd As String = String.Empty
                                ' With a delegate, the stored text is passed with False as the
                                ' third argument, and the value in outPwd afterwards becomes the
                                ' password. A False return fails the load and leaves the loop, so
                                ' later fields stay at their defaults. Without a delegate, the
                                ' stored text is used as it is.
                                If Not CryptDlgt Is Nothing Then
                                    If CryptDlgt(pwd, outPwd, False) = False Then
                                        FromRow = False
                                        Exit For
                                    End If
                                Else
                                    outPwd = pwd
                                End If
                                Me.UserPwd = outPwd
                            End If
                        Case cPrmUseAuth.ToLower, "UseAuth".ToLower
                            Me.UseAuthData = CType(nmValue, KsBinValue).ValueBool

                        Case cPrmCnnDura.ToLower, "ConnDura".ToLower
                            Me.ConnDuration = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmRecPingTO.ToLower, "TOPingRec".ToLower
                            Me.TimeOutPingReceive = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmRecPingDTO.ToLower, "TOPingDta".ToLower
                            Me.TimeOutReceivePingData = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmRecPingATO.ToLower, "TOPingAnsw".ToLower
                            Me.TimeOutReceivePingAnswer = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmSndPingTO.ToLower, "TOPingSnd".ToLower
                            Me.TimeOutPingSend = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmPingInterv.ToLower, cPrmPingInterv.ToLower
                            Me.PingIntervall = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmPrgSndBffSize.ToLower, "BffSzeSnd".ToLower
                            Me.SizeSendBuffer = CType(nmValue, KsBinValue).ValueInt32
                        Case cPrmPrgRecBffSize.ToLower, cPrmPrgRecBffSze2.ToLower, "BffSzeRec".ToLower
                            Me.SizeReceiveBuffer = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmCnnChkTyp.ToLower
                            Me.TcpConnCheckType = CType(nmValue, KsBinValue).ValueInt32

                        Case cPrmCnnTlsType.ToLower
                            Try
                                ' Written to the field directly, not through the setter. A
                                ' conversion failure falls back to TLS instead of failing the
                                ' whole load.
                                _ConnTlsType = CType(nmValue, KsBinValue).ValueInt32
                            Catch ex As Exception
                                _ConnTlsType = KsTcpTlsTypes.TLS
                            End Try

                        Case cPrmCnnChkCertRevoc.ToLower
                            ' Also set on the field directly; no setter is involved.
                            _ConnChkCertRevoc = CType(nmValue, KsBinValue).ValueBool
                    End Select
                Next

            Catch
                ' Any exception ends the load with False and keeps the fields set before it.
                FromRow = False
            End Try
        End Function

        ''' <summary>
        ''' Same matching and user-data rules as FromRow, applied to the columns of a database
        ''' reader.
        ''' </summary>
        Public Function FromDbData(ByRef Reader As System.Data.Common.DbDataReader) As Boolean
            Return FromDbData(Reader, False, False, Nothing)
        End Function

        Public Function FromDbData(ByRef Reader As System.Data.Common.DbDataReader, ByVal SetUserData As Boolean, ByVal ResetUserData As Boolean) As Boolean
            Return FromDbData(Reader, SetUserData, ResetUserData, Nothing)
        End Function

        Public Function FromDbData(ByRef Reader As System.Data.Common.DbDataReader, ByVal SetUserData As Boolean, ByVal ResetUserData As Boolean, ByVal CryptDlgt As KsSvr20TcpConnDataPwdDecrptDlgt) As Boolean
            Try
                FromDbData = True
                ' As in FromRow, defaults are restored before the reader is checked, so every
                ' failing call still leaves a reset object.
                Reset(ResetUserData)

                If Reader Is Nothing Then
                    FromDbData = False
                    Exit Function
                End If

                ' A reader without rows fails the load, leaving only the defaults.
                If Not Reader.HasRows Then
                    FromDbData = False
                    Exit Function
                End If

                With Reader
                    ' Values come from the row the reader currently points at. Nothing here calls
                    ' Read, so the caller must position the reader first. Column names are matched
                    ' like FromRow field names.
                    For i As Int32 = 0 To .FieldCount - 1
                        Select Case .GetName(i).ToLower
                            Case cPrmCnnNme.ToLower
                                Me.ConnName = .GetString(i)

                            Case cPrmHost.ToLower
                                Me.Host = .GetString(i)
                            Case cPrmPort.ToLower
                                Me.Port = .GetInt32(i)

                            Case cPrmUseSSL.ToLower
                                Me.UseSSL = .GetBoolean(i)

                            Case cPrmLinger.ToLower
                                Me.LingerTime = .GetInt32(i)

                            Case cPrmRecTO.ToLower, "TORec".ToLower
                                Me.TimeOutReceive = .GetInt32(i)
                            Case cPrmRecDTO.ToLower, "TORecDta".ToLower
                                Me.TimeOutReceiveData = .GetInt32(i)
                            Case cPrmRecATO.ToLower, "TORecAnsw".ToLower
                                Me.TimeOutReceiveAnswer = .GetInt32(i)
                            Case cPrmActnTO.ToLower, "TOAction".ToLower
                                Me.TimeoutAction = .GetInt32(i)
                            Case cPrmSndTO.ToLower, "TOSend".ToLower
                                Me.TimeOutSend = .GetInt32(i)
                            Case cPrmCnnTO.ToLower, "TOConn".ToLower
                                Me.TimeOutConnect = .GetInt32(i)

                            Case cPrmBaseLink.ToLower, cPrmBaseLink.ToLower
                                Me.HttpBaseLink = .GetString(i)

                            Case cPrmReconn.ToLower, "ReconnAuto".ToLower
                                Me.AutoReconn = .GetBoolean(i)

                            Case cPrmInfoInterv.ToLower, "InfoInterv".ToLower
                                Me.InfoInterv = .GetInt32(i)

                            Case cPrmUserName.ToLower, "UserNme".ToLower
                                If SetUserData Then Me.UserName = .GetString(i)
                            Case cPrmUserPwd.ToLower, cPrmUserPwd.ToLower
                                If SetUserData Then
                                    Dim pwd As String = .GetString(i)
                                    Dim outPwd As String = String.Empty
                                    If Not CryptDlgt Is Nothing Then
                                        ' Same password handling as FromRow: a False from the
                                        ' delegate fails the load and stops reading further
                                        ' columns.
                                        If CryptDlgt(pwd, outPwd, False) = False Then
                                            FromDbData = False
                                            Exit For
                                        End If
                                    Else
                                        outPwd = pwd
                                    End If
                                    Me.UserPwd = outPwd
                                End If
                            Case cPrmUseAuth.ToLower, "UseAuth".ToLower
                                Me.UseAuthData = .GetBoolean(i)

                            Case cPrmCnnDura.ToLower, "ConnDura".ToLower
                                Me.ConnDuration = .GetInt32(i)

                            Case cPrmRecPingTO.ToLower, "TOPingRec".ToLower
                                Me.TimeOutPingReceive = .GetInt32(i)
                            Case cPrmRecPingDTO.ToLower, "TOPingDta".ToLower
                                Me.TimeOutReceivePingData = .GetInt32(i)
                            Case cPrmRecPingATO.ToLower, "TOPingAnsw".ToLower
                                Me.TimeOutReceivePingAnswer = .GetInt32(i)
                            Case cPrmSndPingTO.ToLower, "TOPingSnd".ToLower
                                Me.TimeOutPingSend = .GetInt32(i)
                            Case cPrmPingInterv.ToLower, cPrmPingInterv.ToLower
                                Me.PingIntervall = .GetInt32(i)

                            Case cPrmPrgSndBffSize.ToLower, "BffSzeSnd".ToLower
                                Me.SizeSendBuffer = .GetInt32(i)
                            Case cPrmPrgRecBffSize.ToLower, cPrmPrgRecBffSze2.ToLower, "BffSzeRec".ToLower
                                Me.SizeReceiveBuffer = .GetInt32(i)

                            Case cPrmCnnChkTyp.ToLower
                                Me.TcpConnCheckType = .GetInt32(i)

                            Case cPrmCnnTlsType.ToLower
                                Try
                                    ' Its own Try keeps a bad TLS column from failing the whole
                                    ' load; the value falls back to TLS.
                                    _ConnTlsType = .GetInt32(i)
                                Catch ex As Exception
                                    _ConnTlsType = KsTcpTlsTypes.TLS
                                End Try

                            Case cPrmCnnChkCertRevoc.ToLower
                                _ConnChkCertRevoc = .GetBoolean(i)
                        End Select

                    Next
                End With

            Catch
                ' Any getter or conversion exception ends the load with False, keeping the columns
                ' already applied.
                FromDbData = False
            End Try

        End Function

        ''' <summary>
        ''' Restores every setting to the same defaults as the field initialisers. ConnName is
        ''' always cleared, and user name and password only when ResetUser is True. Each load method
        ''' calls this first.
        ''' </summary>
        Private Sub Reset(ByVal ResetUser As Boolean)
            _ConnName = String.Empty
            If ResetUser Then

                _UserPwd = String.Empty
                _UserName = String.Empty
            End If
            _Host = String.Empty
            _Port = 0
            _UseSSl = False
            _Linger = 0
            _RecTO = 3000
            _RecDTO = 250
            _RecATO = 15000
            _ActnTO = 120
            _SndTO = 3000
            _CnnTO = 2000
            _BaseLink = String.Empty
            _Reconn = False
            _InfoInterv = 0
            _UseAuth = True
            _CnnDura = 0
            _ConnCheckType = 0
            _ConnTlsType = KsTcpTlsTypes.TLS
            _ConnChkCertRevoc = True

            _RecPingTO = 1000
            _RecPingDTO = 250
            _RecPingATO = 1000
            _SndPingTO = 1500
            _PingInterv = 0

            _BffSizeSnd = 10240
            _BffSizeRec = 10240
        End Sub

        ''' <summary>
        ''' Plain-text overload; any exception becomes False.
        ''' </summary>
        Public Function FromSerialString(ByVal SerialData As String) As Boolean Implements ObleZa.Common20.Data.IKsSerialString.FromSerialString
            Try
                Return FromSerialString(SerialData, False)

            Catch
                FromSerialString = False
            End Try
        End Function

        ''' <summary>
        ''' Parses the "Name:value" lines made by ToSerialString, after decoding Base64 when
        ''' AsBase64 is set. It then hands the full text to FromInhSerialStr, whose result becomes
        ''' the return value.
        ''' </summary>
        Public Function FromSerialString(ByVal SerialData As String, ByVal AsBase64 As Boolean) As Boolean Implements ObleZa.Common20.Data.IKsSerialString.FromSerialString
            Dim strLine As String
            Dim sStrRead As IO.StringReader = Nothing

            Try
                FromSerialString = True

                sStrRead = Nothing
                If AsBase64 Then
                    ' Decoding and creating the reader both happen before Reset, so invalid Base64
                    ' or a Nothing input returns False with the current settings untouched.
                    SerialData = New Text.UTF8Encoding().GetString(Convert.FromBase64String(SerialData))
                End If
                sStrRead = New IO.StringReader(SerialData)
                ' Resets including user data, so name and password come only from this text. In
                ' FromRow and FromDbData, by contrast, the caller chooses.
                Reset(True)

                strLine = String.Empty
                Do
                    ' ReadLine returns Nothing at the end of the text. The IsNullOrEmpty test
                    ' skips that final Nothing and any blank lines, and the loop condition then
                    ' stops.
                    strLine = sStrRead.ReadLine
                    If Not String.IsNullOrEmpty(strLine) AndAlso (Not strLine.Trim.StartsWith("'") Or Not strLine.Trim.ToUpper.StartsWith("REM")) Then
                        ' Select Case True takes the first case whose key prefixes the line,
                        ' compared in upper case. No key is a prefix of another, so case order
                        ' does not change the branch. The test uses the untrimmed line, so
                        ' indented lines match nothing. The value is the trimmed line after the
                        ' key length plus one for the colon: "Port: 8080" gives Substring(5) = "
                        ' 8080", trimmed to 8080.
                        Select Case True
                            Case strLine.ToUpper.StartsWith(cPrmActnTO.ToUpper)
                                ' A non-numeric value makes Int32.Parse throw. The Catch returns
                                ' False, later lines stay unread, and the subclass hook is
                                ' skipped.
                                TimeoutAction = Int32.Parse(strLine.Trim().Substring(cPrmActnTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmBaseLink.ToUpper)
                                HttpBaseLink = strLine.Trim().Substring(cPrmBaseLink.Length + 1).Trim()
                            Case strLine.ToUpper.StartsWith(cPrmCnnChkTyp.ToUpper)
                                ' Assigned to the field directly. The property would store the
                                ' same value, as it has no range check.
                                Me._ConnCheckType = Int32.Parse(strLine.Trim().Substring(cPrmCnnChkTyp.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmCnnTlsType.ToUpper)
                                Try
                                    ' Its own Try means an unreadable TLS value falls back to TLS
                                    ' and parsing continues with the next line.
                                    TcpConnTlsType = Int32.Parse(strLine.Trim().Substring(cPrmCnnTlsType.Length + 1).Trim())
                                Catch ex As Exception
                                    TcpConnTlsType = KsTcpTlsTypes.TLS
                                End Try
                            Case strLine.ToUpper.StartsWith(cPrmCnnChkCertRevoc.ToUpper)
                                TcpConnChkCertRevoc = KsStdHelper.StringToBool(strLine.Trim().Substring(cPrmCnnChkCertRevoc.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmCnnDura.ToUpper)
                                Me.ConnDuration = Int32.Parse(strLine.Trim().Substring(cPrmCnnDura.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmCnnTO.ToUpper)
                                TimeOutConnect = Int32.Parse(strLine.Trim().Substring(cPrmCnnTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmHost.ToUpper)
                                Host = strLine.Trim().Substring(cPrmHost.Length + 1).Trim()
                            Case strLine.ToUpper.StartsWith(cPrmInfoInterv.ToUpper)
                                InfoInterv = Int32.Parse(strLine.Trim().Substring(cPrmInfoInterv.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmLinger.ToUpper)
                                LingerTime = Int32.Parse(strLine.Trim().Substring(cPrmLinger.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmPingInterv.ToUpper)
                                PingIntervall = Int32.Parse(strLine.Trim().Substring(cPrmPingInterv.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmPort.ToUpper)
                                Port = Int32.Parse(strLine.Trim().Substring(cPrmPort.Length + 1).Trim())

                            Case strLine.ToUpper.StartsWith(cPrmPrgRecBffSize.ToUpper)
                                ' Matches only the "ReceiveBufferv" spelling, which is the one
                                ' ToSerialString writes.
                                SizeReceiveBuffer = Int32.Parse(strLine.Trim().Substring(cPrmPrgRecBffSize.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmPrgSndBffSize.ToUpper)
                                SizeSendBuffer = Int32.Parse(strLine.Trim().Substring(cPrmPrgSndBffSize.Length + 1).Trim())

                            Case strLine.ToUpper.StartsWith(cPrmRecATO.ToUpper)
                                TimeOutReceiveAnswer = Int32.Parse(strLine.Trim().Substring(cPrmRecATO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmRecDTO.ToUpper)
                                TimeOutReceiveData = Int32.Parse(strLine.Trim().Substring(cPrmRecDTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmReconn.ToUpper)
                                AutoReconn = KsStdHelper.StringToBool(strLine.Trim().Substring(cPrmReconn.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmRecPingATO.ToUpper)
                                TimeOutReceivePingAnswer = Int32.Parse(strLine.Trim().Substring(cPrmRecPingATO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmRecPingDTO.ToUpper)
                                TimeOutReceivePingData = Int32.Parse(strLine.Trim().Substring(cPrmRecPingDTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmRecPingTO.ToUpper)
                                TimeOutPingReceive = Int32.Parse(strLine.Trim().Substring(cPrmRecPingTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmRecTO.ToUpper)
                                TimeOutReceive = Int32.Parse(strLine.Trim().Substring(cPrmRecTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmSndPingTO.ToUpper)
                                TimeOutPingSend = Int32.Parse(strLine.Trim().Substring(cPrmSndPingTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmSndTO.ToUpper)
                                TimeOutSend = Int32.Parse(strLine.Trim().Substring(cPrmSndTO.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmUseAuth.ToUpper)
                                UseAuthData = KsStdHelper.StringToBool(strLine.Trim().Substring(cPrmUseAuth.Length + 1).Trim())
                            Case strLine.ToUpper.StartsWith(cPrmUserName.ToUpper)
                                UserName = strLine.Trim().Substring(cPrmUserName.Length + 1).Trim()
                            Case strLine.ToUpper.StartsWith(cPrmUserPwd.ToUpper)
                                ' The password is taken from its line as written, with no delegate
                                ' involved, and then trimmed by the setter.
                                UserPwd = strLine.Trim().Substring(cPrmUserPwd.Length + 1).Trim()
                            Case strLine.ToUpper.StartsWith(cPrmUseSSL.ToUpper)
                                UseSSL = KsStdHelper.StringToBool(strLine.Trim().Substring(cPrmUseSSL.Length + 1).Trim())
                        End Select

                    End If
                Loop Until strLine Is Nothing


                ' The whole decoded text, base lines included, goes to the hook; the base hook
                ' returns True.
                FromSerialString = FromInhSerialStr(SerialData)

            Catch
                FromSerialString = False
            End Try
        End Function


        ''' <summary>
        ''' Plain-text overload without an IsOk result; exceptions become an empty string.
        ''' </summary>
        Public Function ToSerialString() As String Implements ObleZa.Common20.Data.IKsSerialString.ToSerialString
            Try
                Return ToSerialString(False, Nothing)

            Catch
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Writes one "Name:value" line per setting in a fixed order, then any subclass text. With
        ''' AsBase64, the whole text is UTF-8 encoded and converted to a single Base64 string
        ''' without line breaks.
        ''' </summary>
        Public Function ToSerialString(ByVal AsBase64 As Boolean, ByRef IsOk As Boolean) As String Implements ObleZa.Common20.Data.IKsSerialString.ToSerialString
            Try

                IsOk = True
                Dim serStr As New System.Text.StringBuilder
                ' Values are read through the properties, so they carry the clamps already
                ' applied. Booleans go through KsStdHelper.BoolToString here and are read back
                ' with KsStdHelper.StringToBool in FromSerialString.
                serStr.AppendLine(cPrmActnTO & ":" & TimeoutAction.ToString)
                serStr.AppendLine(cPrmBaseLink & ":" & HttpBaseLink)
                serStr.AppendLine(cPrmCnnChkTyp & ":" & TcpConnCheckType.ToString)
                ' The TLS type is stored as its integer value, which FromSerialString reads back
                ' with Int32.Parse.
                serStr.AppendLine(cPrmCnnTlsType & ":" & CType(TcpConnTlsType, Integer).ToString)
                serStr.AppendLine(cPrmCnnChkCertRevoc & ":" & KsStdHelper.BoolToString(TcpConnChkCertRevoc))
                serStr.AppendLine(cPrmCnnDura & ":" & ConnDuration.ToString)
                serStr.AppendLine(cPrmCnnTO & ":" & TimeOutConnect.ToString)
                serStr.AppendLine(cPrmHost & ":" & Host)
                serStr.AppendLine(cPrmInfoInterv & ":" & InfoInterv.ToString)
                serStr.AppendLine(cPrmLinger & ":" & LingerTime.ToString)
                serStr.AppendLine(cPrmPingInterv & ":" & PingIntervall.ToString)
                serStr.AppendLine(cPrmPort & ":" & Port.ToString)
                serStr.AppendLine(cPrmPrgRecBffSize & ":" & SizeReceiveBuffer.ToString)
                serStr.AppendLine(cPrmPrgSndBffSize & ":" & SizeSendBuffer.ToString)
                serStr.AppendLine(cPrmRecATO & ":" & TimeOutReceiveAnswer.ToString)
                serStr.AppendLine(cPrmRecDTO & ":" & TimeOutReceiveData.ToString)
                serStr.AppendLine(cPrmReconn & ":" & KsStdHelper.BoolToString(AutoReconn))
                serStr.AppendLine(cPrmRecPingATO & ":" & TimeOutReceivePingAnswer.ToString)
                serStr.AppendLine(cPrmRecPingDTO & ":" & TimeOutReceivePingData.ToString)
                serStr.AppendLine(cPrmRecPingTO & ":" & TimeOutPingReceive.ToString)
                serStr.AppendLine(cPrmRecTO & ":" & TimeOutReceive.ToString)
                serStr.AppendLine(cPrmSndPingTO & ":" & TimeOutPingSend.ToString)
                serStr.AppendLine(cPrmSndTO & ":" & TimeOutSend.ToString)
                serStr.AppendLine(cPrmUseAuth & ":" & KsStdHelper.BoolToString(UseAuthData))
                serStr.AppendLine(cPrmUserName & ":" & UserName)
                ' The password is written as stored, without the delegate that FromRow and
                ' FromDbData apply when reading.
                serStr.AppendLine(cPrmUserPwd & ":" & UserPwd)
                serStr.AppendLine(cPrmUseSSL & ":" & KsStdHelper.BoolToString(UseSSL))

                ' The hook may set IsOk to False. The text is still returned, and FileSave then
                ' declines to write it.
                Dim inhString As String = ToInhSerialStr(IsOk)
                ' Subclass text starts after the base lines, and FromSerialString ignores every
                ' line that matches no base key.
                If Not String.IsNullOrEmpty(inhString) Then serStr.AppendLine(inhString)

                If AsBase64 Then
                    Return Convert.ToBase64String(New Text.UTF8Encoding().GetBytes(serStr.ToString))
                Else
                    Return serStr.ToString
                End If

            Catch
                IsOk = False
                Return String.Empty
            End Try
        End Function


        ''' <summary>
        ''' Hook for subclasses. It receives the whole decoded text after the base keys are parsed
        ''' and returns the load result; the base version reports success.
        ''' </summary>
        Protected Overridable Function FromInhSerialStr(ByVal SerialInpData As String) As Boolean
            Return True
        End Function

        ''' <summary>
        ''' Hook for subclasses. It returns extra lines to append to the text form and sets IsOK;
        ''' the base version adds nothing and reports success.
        ''' </summary>
        Protected Overridable Function ToInhSerialStr(ByRef IsOK As Boolean) As String
            IsOK = True
            Return String.Empty
        End Function

    End Class

End Namespace
