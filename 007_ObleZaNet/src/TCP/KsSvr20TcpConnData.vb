' Holds the settings of one TCP client connection (host, port, SSL/TLS options, timeouts, ping and
' request intervals, buffer sizes and HTTP Basic credentials) and persists them as a block of
' Key:Value text lines. ToSerialString builds that block from the public getters, and
' FromSerialString parses it back through the same property setters, so the setters' clamping
' applies to loaded values too. Either direction can use Base64 over UTF-8. FileSave, FileRead and
' FileDelete all work on one file whose path is RootDir, then ConnName, then the .KSCI extension,
' so RootDir and ConnName must be set before any file call. Derived classes add their own keys by
' overriding ToInhSerialStr and FromInhSerialStr, which run after the base keys in both
' directions.
Imports System.IO
Imports System.Text
Imports ObleZa.Common20
Imports ObleZa.Common20.FileHandling

Imports ObleZa.Common20.Data
Imports ObleZa.Common20.RegEdit

Namespace TCP
  ''' <summary>
  ''' Classe per contenere i data dei client tcp da interrogare circa il proprio stato
  ''' Default: no ssl
  ''' </summary>
  ''' <remarks></remarks>
  Public Class KsSvr20TcpConnData
    Implements IKsTcpConnData, IKsSerialString
    '________________________________________________________
    '
    ' CostanTi
    '________________________________________________________
    '
    Private Const cFleExt As String = ".KSCI"
    '
    Private Const cPrmHost As String = "Host"
    ''' <summary>
    ''' Key names of the Key:Value lines. FromSerialString matches them case-insensitively as line
    ''' prefixes, while ToSerialString writes the same spellings as literals, so renaming a key
    ''' means changing both places.
    ''' </summary>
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
    '
    Private Const cPrmRecPingTO As String = "ReceivePingTimeOut"
    Private Const cPrmRecPingDTO As String = "ReceiveDataPingTimeOut"
    Private Const cPrmRecPingATO As String = "RecAnswerPingTimeOut"
    Private Const cPrmSndPingTO As String = "SendPingTimeOut"
    Private Const cPrmPingInterv As String = "PingInterv"
    '
    Private Const cPrmPrgSndBffSize As String = "SendBuffer"
    ''' <summary>
    ''' Both receive-buffer keys are accepted on read, but ToSerialString writes only ReceiveBuffer.
    ''' FromSerialString tests this longer key first, and a line such as ReceiveBuffer:2048 fails
    ''' that test at the colon, so it falls through to the next case.
    ''' </summary>
    Private Const cPrmPrgRecBffSize As String = "ReceiveBufferv"
    Private Const cPrmPrgRecBffSze2 As String = "ReceiveBuffer"
    '________________________________________________________
    '
    ' VariaBili Private e/o Protected
    '________________________________________________________
    '
    Protected _IsUsr As Boolean = False
    ''' <summary>
    ''' Prefixed to ConnName to build the settings file path. The RootDir setter keeps it either
    ''' empty or ending with a directory separator.
    ''' </summary>
    Protected _MyRootDir As String = String.Empty
    Protected _MyBaseDir As String = String.Empty
    Protected _RegHld As New KsRegEdit

    ''' <summary>
    ''' Names the settings file. The public constructors reject an empty value, but the ConnName
    ''' setter accepts one.
    ''' </summary>
    Protected _ConnName As String = String.Empty
    '
    Protected _UserPwd As String = String.Empty

    Protected _Host As String = String.Empty
    Protected _Port As Integer = 0
    Protected _UseSSl As Boolean = False
    '
    Protected _Linger As Integer = 0
    ''' <summary>
    ''' These defaults apply until a setter or FromSerialString replaces them. FromSerialString
    ''' leaves any field whose key is absent at its current value, apart from the three fields it
    ''' resets.
    ''' </summary>
    Protected _RecTO As Integer = 3000
    Protected _RecDTO As Integer = 250
    Protected _RecATO As Integer = 15000
    Protected _ActnTO As Integer = 120
    Protected _SndTO As Integer = 3000
    Protected _CnnTO As Integer = 2000
    Protected _BaseLink As String = String.Empty
    Protected _Reconn As Boolean = False
    Protected _InfoInterv As Integer = 0
    '
    Protected _UserName As String = String.Empty

    Protected _UseAuth As Boolean = True
    '
    Protected _CnnDura As Integer = 0
    '
    Protected _ConnCheckType As Integer = 0 ' 0 = nessuno
    ''' <summary>
    ''' ConnCheckType, ConnTlsType and ConnChkCertRevoc are the only fields FromSerialString resets
    ''' to these defaults before parsing, so text lacking those keys still yields 0, TLS and True.
    ''' </summary>
    Protected _ConnTlsType As KsTcpTlsTypes = KsTcpTlsTypes.TLS
    Protected _ConnChkCertRevoc As Boolean = True
    '
    Protected _RecPingTO As Integer = 1000
    Protected _RecPingDTO As Integer = 250
    Protected _RecPingATO As Integer = 1000
    Protected _SndPingTO As Integer = 1500
    '
    Protected _PingInterv As Integer = 0
    '
    Protected _BffSizeSnd As Integer = 10240
    ''' <summary>
    ''' Both buffers start at 10240. The send setter raises anything below 1024 to 1024, while the
    ''' receive setter only turns values below 1 into 0.
    ''' </summary>
    Protected _BffSizeRec As Integer = 10240
    ''' <summary>
    ''' Used only to close the reader or writer in the Finally blocks of the file methods.
    ''' </summary>
    Private _FH As New ObleZa.Common20.FileHandling.FileHelp
    '________________________________________________________
    '
    ' CostRuttori
    '________________________________________________________
    '
    Protected Sub New()
    End Sub
    '
    Public Sub New(ByVal xConnName As String)
      ' Concatenating with an empty string turns Nothing into an empty string before Trim, so a
      ' null name reaches the check below and raises ArgumentException rather than
      ' NullReferenceException.
      _ConnName = (String.Empty & xConnName).Trim
      If String.IsNullOrEmpty(_ConnName) Then Throw New ArgumentException("No valid hostname", "xConnName")
    End Sub
    '
    Public Sub New(ByVal RootDir As String, ByVal xConnName As String)
      _ConnName = (String.Empty & xConnName).Trim
      If String.IsNullOrEmpty(_ConnName) Then Throw New ArgumentException("No valid hostname", "xHostName")
      ' Goes through the RootDir setter so that the trailing directory separator is added.
      Me.RootDir = (String.Empty & RootDir).Trim
    End Sub
    '________________________________________________________
    '
    ' ProPerty
    '________________________________________________________
    '
    Public Property ConnName() As String
      Get
        Return _ConnName
      End Get
      Set(ByVal Value As String)
        ' Same null-to-empty idiom as the constructors, but an empty or blank name is stored
        ' without error here. The file methods would then use a file named only by the extension.
        _ConnName = String.Empty & Value
        _ConnName = _ConnName.Trim
      End Set
    End Property
    '
    Public Property RootDir() As String
      Get
        Return _MyRootDir
      End Get
      Set(ByVal Value As String)
        _MyRootDir = String.Empty & Value
        _MyRootDir = _MyRootDir.Trim
        Try
          ' An empty root is left alone, which makes file paths relative to the current directory,
          ' and a separator already present is not doubled. For example, data becomes data
          ' followed by the platform separator.
          If String.IsNullOrEmpty(_MyRootDir) OrElse _
            _MyRootDir.EndsWith(Path.DirectorySeparatorChar) Then Exit Try
          _MyRootDir &= Path.DirectorySeparatorChar
        Catch ex As Exception 'catch any exceptions
        End Try
      End Set
    End Property
    '
    Public Property TcpConnCheckType() As Integer
      Get
        Return _ConnCheckType
      End Get
      Set(ByVal Value As Integer)
        ' No range check is applied, so any integer is stored and serialized; the field comment
        ' marks 0 as none.
        _ConnCheckType = Value
      End Set
    End Property
    '
    Public Property TcpConnTlsType() As KsTcpTlsTypes
      Get
        Return _ConnTlsType
      End Get
      Set(ByVal Value As KsTcpTlsTypes)
        _ConnTlsType = Value
      End Set
    End Property
    '
    Public Property TcpConnChkCertRevoc() As Boolean
      Get
        Return _ConnChkCertRevoc
      End Get
      Set(ByVal Value As Boolean)
        _ConnChkCertRevoc = Value
      End Set
    End Property
    '
    Public Property ConnDuration() As Integer Implements IKsTcpConnData.ConnDuration
      Get
        Return _CnnDura
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _CnnDura = Value
      End Set
    End Property
    '
    Public Property Host() As String Implements IKsTcpConnData.Host
      Get
        Return _Host
      End Get
      Set(ByVal Value As String)
        _Host = String.Empty & Value
        _Host = _Host.Trim
      End Set
    End Property
    '
    Public ReadOnly Property PingAuto() As Boolean Implements IKsTcpConnData.PingAuto
      Get
        ' True only when PingIntervall is positive. That setter turns negatives into 0, so a
        ' negative input also disables automatic pinging.
        Return _PingInterv > 0
      End Get
    End Property
    '
    Public Property PingIntervall() As Integer
      Get
        Return _PingInterv
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _PingInterv = Value
      End Set
    End Property
    '
    Public Property Port() As Integer Implements IKsTcpConnData.Port
      Get
        Return _Port
      End Get
      Set(ByVal Value As Integer)
        ' Clamped to 0..65535, so 70000 is stored as 65535 and -5 as 0. A value of 0 is kept, and
        ' GetHttpURL replaces it with a scheme default.
        If Value < 0 Then Value = 0
        If Value > 65535 Then Value = 65535
        _Port = Value
      End Set
    End Property
    '
    Public Property UseSSL() As Boolean Implements IKsTcpConnData.UseSSL
      Get
        Return _UseSSl
      End Get
      Set(ByVal Value As Boolean)
        _UseSSl = Value
      End Set
    End Property
    '
    Public Property TimeOutConnect() As Integer Implements IKsTcpConnData.TimeOutConnect
      Get
        Return _CnnTO
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _CnnTO = Value
      End Set
    End Property
    '
    Public Property TimeOutSend() As Integer Implements IKsTcpConnData.TimeOutSend
      Get
        Return _SndTO
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _SndTO = Value
      End Set
    End Property
    '
    Public Property TimeOutReceive() As Integer Implements IKsTcpConnData.TimeOutReceive
      Get
        Return _RecTO
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _RecTO = Value
      End Set
    End Property
    '
    Public Property TimeOutReceiveData() As Integer Implements IKsTcpConnData.TimeOutReceiveData
      Get
        Return _RecDTO
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _RecDTO = Value
      End Set
    End Property
    '
    Public Property TimeOutReceiveAnswer() As Integer
      Get
        Return _RecATO
      End Get
      Set(ByVal Value As Integer)
        ' Uses a floor of 1000 instead of 0, so a stored or loaded 500 becomes 1000. The ping
        ' answer timeout below uses the same floor.
        If Value < 1000 Then Value = 1000
        _RecATO = Value
      End Set
    End Property
    '
    Public Property TimeoutAction() As Integer Implements IKsTcpConnData.TimeoutAction
      Get
        Return _ActnTO
      End Get
      Set(ByVal Value As Integer)
        ' Uses a floor of 1, so 0 or a negative value becomes 1.
        If Value < 1 Then Value = 1
        _ActnTO = Value
      End Set
    End Property
    '
    Public Property TimeOutPingSend() As Integer
      Get
        Return _SndPingTO
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _SndPingTO = Value
      End Set
    End Property
    '
    Public Property TimeOutPingReceive() As Integer Implements IKsTcpConnData.TimeOutPingReceive
      Get
        Return _RecPingTO
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _RecPingTO = Value
      End Set
    End Property
    '
    Public Property TimeOutReceivePingData() As Integer
      Get
        Return _RecPingDTO
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _RecPingDTO = Value
      End Set
    End Property
    '
    Public Property TimeOutReceivePingAnswer() As Integer
      Get
        Return _RecPingATO
      End Get
      Set(ByVal Value As Integer)
        If Value < 1000 Then Value = 1000
        _RecPingATO = Value
      End Set
    End Property
    '
    Public Property LingerTime() As Integer Implements IKsTcpConnData.LingerTime
      Get
        Return _Linger
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _Linger = Value
      End Set
    End Property
    '
    Public Property AutoReconn() As Boolean Implements IKsTcpConnData.AutoReconn
      Get
        Return _Reconn
      End Get
      Set(ByVal Value As Boolean)
        _Reconn = Value
      End Set
    End Property
    '
    '
    Public Property InfoInterv() As Integer
      Get
        Return _InfoInterv
      End Get
      Set(ByVal Value As Integer)
        If Value < 0 Then Value = 0
        _InfoInterv = Value
      End Set
    End Property
    '
    Public Property HttpBaseLink() As String
      Get
        Return _BaseLink
      End Get
      Set(ByVal Value As String)
        _BaseLink = String.Empty & Value
        _BaseLink = _BaseLink.Trim
      End Set
    End Property
    '
    Public ReadOnly Property RemoteEndpoint() As String
      Get
        ' Plain host:port text built from the stored port, so port 0 shows as :0, unlike
        ' GetHttpURL.
        Return Host & ":" & Port.ToString
      End Get
    End Property
    '
    Public Property UserName() As String
      Get
        Return _UserName
      End Get
      Set(ByVal Value As String)
        _UserName = String.Empty & Value
        _UserName = _UserName.Trim
      End Set
    End Property
    '
    Public Property UserPwd() As String
      Get
        Return _UserPwd
      End Get
      Set(ByVal Value As String)
        _UserPwd = String.Empty & Value
        _UserPwd = _UserPwd.Trim
      End Set
    End Property
    '
    Public Property UseAuthData() As Boolean
      Get
        Return _UseAuth
      End Get
      Set(ByVal Value As Boolean)
        _UseAuth = Value
      End Set
    End Property
    '
    Public Property SizeSendBuffer() As Integer Implements IKsTcpConnData.SizeSendBuffer
      Get
        Return _BffSizeSnd
      End Get
      Set(ByVal Value As Integer)
        ' Any value below 1024, including 0 and negatives, ends up as 1024, so the stored send
        ' buffer is never smaller than that.
        If Value < 1024 Then Value = 1024
        If Value < 1 Then
          Value = 0
        End If
        _BffSizeSnd = Value
      End Set
    End Property
    '
    Public Property SizeReceiveBuffer() As Integer
      Get
        Return _BffSizeRec
      End Get
      Set(ByVal Value As Integer)
        ' Zero and negatives become 0; there is no 1024 floor as on the send buffer.
        If Value < 1 Then
          Value = 0
        End If
        _BffSizeRec = Value
      End Set
    End Property
    '________________________________________________________________
    '
    '  Methods
    '---------------------------------------------------------------
    '
    ''' <summary>
    '''  Ritorna l'intestazione di autenticazione HTTP Basic
    ''' </summary>
    ''' <remarks></remarks>
    '''  http://en.wikipedia.org/wiki/Basic_access_authentication
    Public Function GetCodedUserAuth() As String Implements IKsTcpConnData.GetCodedUserAuth
      ' Mode 0 selects the Basic form.
      Return GetCodedUserAuth(0)
    End Function
    Public Overridable Function GetCodedUserAuth(ByVal Mode As Integer) As String Implements IKsTcpConnData.GetCodedUserAuth
      Try
        GetCodedUserAuth = String.Empty
        ' Every Mode, including unknown ones, yields the same header: Basic, a space, then Base64
        ' of the UTF-8 bytes of UserName, a colon and the password. For user a and password b, the
        ' text a:b becomes YTpi, giving Basic YTpi.
        Select Case Mode
          Case 0 '  BASE
            GetCodedUserAuth = "Basic " & Convert.ToBase64String(New _
               System.Text.UTF8Encoding().GetBytes(UserName & ":" & _UserPwd))
          Case Else
            GetCodedUserAuth = "Basic " & Convert.ToBase64String(New _
               System.Text.UTF8Encoding().GetBytes(UserName & ":" & _UserPwd))
        End Select
      Catch ex As Exception
        ' Any failure yields an empty string instead of an exception.
        GetCodedUserAuth = String.Empty
      End Try
    End Function
    '
    ''' <summary>
    ''' Ritora l'endpoint HTTP/HTTPS come formattato
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetHttpURL() As String Implements IKsTcpConnData.GetHttpURL
      Try
        GetHttpURL = String.Empty
        Dim WrkHttpEndpoint As String = String.Empty
        If UseSSL = True Then
          WrkHttpEndpoint = "HTTPS://"
        Else
          WrkHttpEndpoint = "HTTP://"
        End If
        WrkHttpEndpoint &= Host
        Dim WrkPort As Integer = Port
        ' Port 0 means no explicit port, so the scheme default is written instead; the URL always
        ' carries a port.
        If WrkPort = 0 Then
          If UseSSL Then
            WrkPort = 443 ' HTTPS 
          Else
            WrkPort = 80  ' HTTP 
          End If
        End If
        WrkHttpEndpoint &= ":" & WrkPort.ToString & "/"
        '
        Dim BaseLink As String = HttpBaseLink
        ' rimuovo eventuale "/" iniziale
        If Not String.IsNullOrEmpty(BaseLink) AndAlso _
           BaseLink.StartsWith("/") Then BaseLink = BaseLink.Substring(1)
        ' An empty base link leaves the URL ending in the slash after the port.
        WrkHttpEndpoint &= BaseLink
        Return WrkHttpEndpoint
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function
    '________________________________________________________
    '
    '  I/O con File
    '--------------------------------------------------------
    '
    Public Function FileDelete() As Boolean
      ' Returns True both when the file was deleted and when it did not exist, and False only when
      ' FileInfo or Delete throws.
      Try
        FileDelete = True
        Dim FI As FileInfo = Nothing
        FI = New FileInfo(_MyRootDir & _ConnName & cFleExt)
        If FI.Exists Then FI.Delete()
      Catch ex As Exception
        Return False
      End Try
    End Function
    '
    Public Function FileSave(ByVal AsBase64 As Boolean) As Boolean
      Dim SW As StreamWriter = Nothing
      Try
        Dim strToBeWrtn As String
        FileSave = True
        Dim FI As New FileInfo(_MyRootDir & ConnName & cFleExt)
        ' An existing file is truncated and reused. Otherwise the directory is created first,
        ' because CreateText does not create missing directories.
        If FI.Exists Then
          SW = New StreamWriter(FI.Open(FileMode.Truncate))
        Else
          If FI.Directory.Exists = False Then FI.Directory.Create()
          SW = FI.CreateText
        End If
        Dim _IsOk As Boolean = False
        ' The file is already open, and emptied if it existed, before serialization runs. A failed
        ' or empty serialization therefore leaves an empty file, and the method returns False.
        strToBeWrtn = ToSerialString(AsBase64, _IsOk)
        If ((Not String.IsNullOrEmpty(strToBeWrtn)) And _IsOk) Then
          SW.Write(strToBeWrtn)
        Else
          FileSave = False
        End If
      Catch ex As Exception
        Return False
      Finally
        ' Runs on success and on exception alike, so the writer is closed even when nothing was
        ' written.
        _FH.CloseFile(SW)
      End Try
    End Function
    '
    Public Function FileRead(ByVal AsBase64 As Boolean) As Boolean
      Dim SR As StreamReader = Nothing
      Try
        Dim strToBeRead As String
        FileRead = True
        Dim FI As New FileInfo(_MyRootDir & ConnName & cFleExt)
        ' A missing file returns False without touching the current settings.
        If FI.Exists Then
          SR = FI.OpenText()
        Else
          Return False
        End If
        strToBeRead = SR.ReadToEnd()
        ' The whole file content goes to FromSerialString, whose result, including the
        ' derived-class part, becomes the return value. AsBase64 must match the setting used when
        ' the file was saved.
        Return FromSerialString(strToBeRead, AsBase64)
      Catch ex As Exception
        Return False
      Finally
        _FH.CloseFile(SR)
      End Try
    End Function

    Public Function FileRead(ByVal FI As FileInfo, ByVal AsBase64 As Boolean) As Boolean
      Dim SR As StreamReader = Nothing
      Try
        Dim strToBeRead As String
        FileRead = True
        ' A Nothing argument returns False without reading anything.
        If FI Is Nothing Then
          Return False
        End If
        ' Refresh makes Exists reflect the disk now, because a FileInfo created earlier may hold
        ' stale state.
        FI.Refresh()

        If FI.Exists = False Then
          Return False
        End If
        If FI.Exists Then
          SR = FI.OpenText()
        Else
          Return False
        End If
        strToBeRead = SR.ReadToEnd()
        Return FromSerialString(strToBeRead, AsBase64)
      Catch ex As Exception
        Return False
      Finally
        _FH.CloseFile(SR)
      End Try
    End Function
    '
    Public Overloads Function FromSerialString(ByVal SerialData As String) As Boolean Implements ObleZa.Common20.Data.IKsSerialString.FromSerialString
      Try
        ' Reads the plain-text form; use the two-argument overload for Base64 content.
        Return FromSerialString(SerialData, False)
      Catch ex As Exception
        Return False
      End Try
    End Function
    '
    Public Overloads Function FromSerialString(ByVal SerialData As String, _
                                               ByVal AsBase64 As Boolean) As Boolean Implements ObleZa.Common20.Data.IKsSerialString.FromSerialString
      Try
        FromSerialString = True
        Dim SR As StringReader = Nothing
        ' Base64 input is decoded first, and SerialData is replaced by the decoded text, so
        ' FromInhSerialStr later receives plain text as well. Invalid Base64 throws before any
        ' field is reset, so the method returns False with nothing changed.
        If AsBase64 = True Then SerialData = (New UTF8Encoding).GetString(Convert.FromBase64String(SerialData))
        SR = New StringReader(SerialData)
        '
        ' Default dei parametri che potrebbero non essere valorizzati
        ' nella struttura serializzata
        '
        _ConnCheckType = 0
        _ConnChkCertRevoc = True
        _ConnTlsType = KsTcpTlsTypes.TLS
        '
        Dim TextLine As String = String.Empty
        ' Reads until ReadLine returns Nothing at the end of the text. That final Nothing also
        ' passes the empty-line test below, so it is never parsed.
        Do
          TextLine = SR.ReadLine()

          ' Null and empty lines are passed over. Every other line goes to the key matching, and a
          ' line that matches no key, such as one starting with an apostrophe, is ignored.
          If Not ((String.IsNullOrEmpty(TextLine) OrElse _
                   (TextLine.Trim.StartsWith("'") And _
                   TextLine.Trim.ToUpper.StartsWith("REM")))) Then
            ' Select Case True runs the first case whose key is a case-insensitive prefix of the
            ' untrimmed line. Keys must therefore begin at column one, and when one key is a
            ' prefix of another, the longer key has to come first. The value is taken after
            ' skipping the key plus one character, the colon written by ToSerialString, and is
            ' then trimmed.
            Select Case True
              '
              Case TextLine.ToUpper.StartsWith(cPrmActnTO.ToUpper)
                ' A value that Int32.Parse rejects throws to the outer Catch. The method then
                ' returns False, lines already applied stay applied, and the remaining lines and
                ' FromInhSerialStr are skipped.
                TimeoutAction = Int32.Parse(TextLine.Trim.Substring(cPrmActnTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmBaseLink.ToUpper)
                HttpBaseLink = TextLine.Trim.Substring(cPrmBaseLink.Length + 1).Trim
                '
              Case TextLine.ToUpper.StartsWith(cPrmCnnChkTyp.ToUpper)
                _ConnCheckType = Int32.Parse(TextLine.Trim.Substring(cPrmCnnChkTyp.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmCnnTlsType.ToUpper)
                Try
                  ' Unlike the other numeric keys, a bad TLS value does not abort the load; it
                  ' falls back to TLS. The parsed number is cast to the enum without checking that
                  ' it names a member.
                  TcpConnTlsType = CType(Int32.Parse(TextLine.Trim.Substring(cPrmCnnTlsType.Length + 1).Trim), KsTcpTlsTypes)
                Catch ex As Exception
                  TcpConnTlsType = KsTcpTlsTypes.TLS
                End Try
                '
              Case TextLine.ToUpper.StartsWith(cPrmCnnChkCertRevoc.ToUpper)
                TcpConnChkCertRevoc = KsStdHelper.StringToBool(TextLine.Trim.Substring(cPrmCnnChkCertRevoc.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmCnnDura.ToUpper)
                ConnDuration = Int32.Parse(TextLine.Trim.Substring(cPrmCnnDura.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmCnnTO.ToUpper)
                TimeOutConnect = Int32.Parse(TextLine.Trim.Substring(cPrmCnnTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmHost.ToUpper)
                Host = TextLine.Trim.Substring(cPrmHost.Length + 1).Trim
                '
              Case TextLine.ToUpper.StartsWith(cPrmInfoInterv.ToUpper)
                InfoInterv = Int32.Parse(TextLine.Trim.Substring(cPrmInfoInterv.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmLinger.ToUpper)
                LingerTime = Int32.Parse(TextLine.Trim.Substring(cPrmLinger.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmPingInterv.ToUpper)
                PingIntervall = Int32.Parse(TextLine.Trim.Substring(cPrmPingInterv.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmPort.ToUpper)
                Port = Int32.Parse(TextLine.Trim.Substring(cPrmPort.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmPrgRecBffSize.ToUpper)
                SizeReceiveBuffer = Int32.Parse(TextLine.Trim.Substring(cPrmPrgRecBffSize.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmPrgRecBffSze2.ToUpper)
                SizeReceiveBuffer = Int32.Parse(TextLine.Trim.Substring(cPrmPrgRecBffSze2.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmPrgSndBffSize.ToUpper)
                SizeSendBuffer = Int32.Parse(TextLine.Trim.Substring(cPrmPrgSndBffSize.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmRecATO.ToUpper)
                ' Goes through the setter, so a loaded value below 1000 is raised to 1000 here
                ' too.
                TimeOutReceiveAnswer = Int32.Parse(TextLine.Trim.Substring(cPrmRecATO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmRecDTO.ToUpper)
                TimeOutReceiveData = Int32.Parse(TextLine.Trim.Substring(cPrmRecDTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmReconn.ToUpper)
                AutoReconn = KsStdHelper.StringToBool(TextLine.Trim.Substring(cPrmReconn.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmRecPingATO.ToUpper)
                TimeOutReceivePingAnswer = Int32.Parse(TextLine.Trim.Substring(cPrmRecPingATO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmRecPingDTO.ToUpper)
                TimeOutReceivePingData = Int32.Parse(TextLine.Trim.Substring(cPrmRecPingDTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmRecPingTO.ToUpper)
                TimeOutPingReceive = Int32.Parse(TextLine.Trim.Substring(cPrmRecPingTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmRecTO.ToUpper)
                TimeOutReceive = Int32.Parse(TextLine.Trim.Substring(cPrmRecTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmSndPingTO.ToUpper)
                TimeOutPingSend = Int32.Parse(TextLine.Trim.Substring(cPrmSndPingTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmSndTO.ToUpper)
                TimeOutSend = Int32.Parse(TextLine.Trim.Substring(cPrmSndTO.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmUseAuth.ToUpper)
                UseAuthData = KsStdHelper.StringToBool(TextLine.Trim.Substring(cPrmUseAuth.Length + 1).Trim)
                '
              Case TextLine.ToUpper.StartsWith(cPrmUserName.ToUpper)
                UserName = TextLine.Trim.Substring(cPrmUserName.Length + 1).Trim
                '
              Case TextLine.ToUpper.StartsWith(cPrmUserPwd.ToUpper)
                ' The password is read as plain text after any Base64 decoding and is trimmed by
                ' the setter, so leading or trailing spaces in it are lost.
                UserPwd = TextLine.Trim.Substring(cPrmUserPwd.Length + 1).Trim
                '
              Case TextLine.ToUpper.StartsWith(cPrmUseSSL.ToUpper)
                UseSSL = KsStdHelper.StringToBool(TextLine.Trim.Substring(cPrmUseSSL.Length + 1).Trim)
                '
            End Select
          End If
        Loop Until TextLine Is Nothing
        ' Runs after all base keys and receives the full decoded text. Its result replaces the
        ' True set above, so a derived class can fail the whole load.
        FromSerialString = FromInhSerialStr(SerialData)
      Catch ex As Exception
        Return False
      End Try
    End Function
    '
    Public Overloads Function ToSerialString() As String Implements ObleZa.Common20.Data.IKsSerialString.ToSerialString
      Try
        Return Me.ToSerialString(False, False)
      Catch ex As Exception
        Return String.Empty
      End Try
    End Function
    '
    Public Overloads Function ToSerialString(ByVal AsBase64 As Boolean, _
                                  ByRef IsOk As Boolean) As String Implements ObleZa.Common20.Data.IKsSerialString.ToSerialString
      Try
        IsOk = True
        Dim SerData As New StringBuilder
        ' Each line uses a key that FromSerialString recognizes, so the output reads back through
        ' the same setters. The values come from the getters and are therefore already clamped.
        SerData.AppendLine("ActionTimeOut:" & TimeoutAction.ToString)
        SerData.AppendLine("BaseLink:" & HttpBaseLink)
        SerData.AppendLine("ConnCheckType:" & TcpConnCheckType.ToString)
        SerData.AppendLine("ConnTlsType:" & CInt(TcpConnTlsType).ToString)
        SerData.AppendLine("ConnChkCertRevoc:" & KsStdHelper.BoolToString(TcpConnChkCertRevoc))
        SerData.AppendLine("ConnDuration:" & ConnDuration.ToString)
        SerData.AppendLine("ConnTimeOut:" & TimeOutConnect.ToString)
        SerData.AppendLine("Host:" & Host)
        SerData.AppendLine("ReqInterv:" & InfoInterv.ToString)
        SerData.AppendLine("PingInterv:" & PingIntervall.ToString)
        SerData.AppendLine("Port:" & Port.ToString)
        ' Written under ReceiveBuffer, which the reader handles in its second receive-buffer case.
        SerData.AppendLine("ReceiveBuffer:" & SizeReceiveBuffer.ToString)
        SerData.AppendLine("SendBuffer:" & SizeSendBuffer.ToString)
        SerData.AppendLine("RecAnswerTimeOut:" & TimeOutReceiveAnswer.ToString)
        SerData.AppendLine("ReceiveDataTimeOut:" & TimeOutReceiveData.ToString)
        SerData.AppendLine("AutoReconn:" & KsStdHelper.BoolToString(AutoReconn))
        SerData.AppendLine("RecAnswerPingTimeOut:" & TimeOutReceivePingAnswer.ToString)
        SerData.AppendLine("ReceiveDataPingTimeOut:" & TimeOutReceivePingData.ToString)
        SerData.AppendLine("ReceivePingTimeOut:" & TimeOutPingReceive.ToString)
        SerData.AppendLine("ReceiveTimeOut:" & TimeOutReceive.ToString)
        SerData.AppendLine("SendPingTimeOut:" & TimeOutPingSend.ToString)
        SerData.AppendLine("SendTimeOut:" & TimeOutSend.ToString)
        SerData.AppendLine("UseAuthData:" & KsStdHelper.BoolToString(UseAuthData))
        SerData.AppendLine("UserName:" & UserName)
        SerData.AppendLine("UserPwd:" & UserPwd)
        SerData.AppendLine("UseSSL:" & KsStdHelper.BoolToString(UseSSL))
        '
        Dim WrkString As String = ToInhSerialStr(IsOk)
        ' The derived part is appended only when it is not empty. Its IsOk result passes through
        ' to the caller, who may see False alongside a non-empty string.
        If Not (String.IsNullOrEmpty(WrkString)) Then
          SerData.AppendLine(WrkString)
        End If
        '
        If AsBase64 Then
          ' Base64 over the UTF-8 bytes of the whole block, matching the decoding in
          ' FromSerialString.
          Return Convert.ToBase64String(New System.Text.UTF8Encoding().GetBytes(SerData.ToString()))
        Else
          Return SerData.ToString
        End If
      Catch ex As Exception
        ' On an exception, IsOk is False and the result is empty, which FileSave treats as
        ' failure.
        IsOk = False
        Return String.Empty
      End Try
    End Function
    '
    Protected Overridable Function FromInhSerialStr(ByVal SerialInpData As String) As Boolean
      '
      ' Aggiunge dati alla serializzazione della classe in esame
      '
      Return True
    End Function
    '
    Protected Overridable Function ToInhSerialStr(ByRef IsOK As Boolean) As String
      '
      ' Aggiunge dati alla serializzazione della classe in esame
      '
      IsOK = True
      ' The base implementation contributes no extra lines and reports success. An override's
      ' lines come back to FromInhSerialStr as part of the full text.
      Return String.Empty
    End Function
  End Class
End Namespace
