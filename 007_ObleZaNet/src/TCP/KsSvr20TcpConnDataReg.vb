' Stores the settings for one named TCP connection as registry values and reads them back through
' properties, with nothing cached in the object except the connection name, the key paths and the
' password. Every property builds its registry call from _IsUsr, _MyBaseDir and one of the
' value-name constants, so changing ConnName redirects all later reads and writes. Getters pass a
' fallback default, and setters clamp numbers to a floor or range before writing. GetHttpURL and
' GetCodedUserAuth derive a request URL and a Basic authorization header from the stored values,
' and Delete removes the connection's key.
Imports ObleZa.Common20.RegEdit
Imports SC = System.Convert

Namespace TCP
''' <summary>
''' TCP Connections...
''' with windows registry
''' </summary>
''' <remarks></remarks>
Public Class KsSvr20TcpConnDataReg
  Implements IKsTcpConnData

  ''' <summary>
  ''' Value names under the connection's key; each is used by exactly one property, except that the
  ''' ping interval name serves both PingAuto and PingIntervall.
  ''' </summary>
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
  Private Const cPrmUseAuth As String = "UseAuthData"
  Private Const cPrmCnnDura As String = "ConnDuration"
  Private Const cPrmCnnChkTyp As String = "ConnCheckType"
  Private Const cPrmCnnTlsType As String = "ConnTlsType"
  Private Const cPrmCnnChkCertRevoc As String = "ConnChkCertRevoc"

  ''' <summary>
  ''' Value names for the ping timeouts and ping interval, kept apart from the ordinary timeouts so
  ''' pings can use shorter limits.
  ''' </summary>
  Private Const cPrmRecPingTO As String = "ReceivePingTimeOut"
  Private Const cPrmRecPingDTO As String = "ReceiveDataPingTimeOut"
  Private Const cPrmRecPingATO As String = "RecAnswerPingTimeOut"
  Private Const cPrmActnPingTO As String = "RecActionPingTimeOut"
  Private Const cPrmSndPingTO As String = "SendPingTimeOut"
  Private Const cPrmPingInterv As String = "PingInterv"

  ''' <summary>
  ''' Value names for the program-side send and receive buffer sizes; both setters enforce a floor
  ''' of 1024.
  ''' </summary>
  Private Const cPrmPrgSndBffSize As String = "SendBuffer"
  Private Const cPrmPrgRecBffSize As String = "ReceiveBuffer"

  ''' <summary>
  ''' Passed as the first argument to every registry call; it starts False, and nothing in this
  ''' class changes it.
  ''' </summary>
  Protected _IsUsr As Boolean = False
  ''' <summary>
  ''' Root key path; the one-argument constructor leaves it empty, so the base path then starts with
  ''' the separator followed by the name.
  ''' </summary>
  Protected _MyRootDir As String = String.Empty
  Protected _MyBaseDir As String = String.Empty

  Protected _RegHld As New KsRegEdit

#Region "ConnName"

  ''' <summary>
  ''' The name is the last segment of _MyBaseDir, so it picks which registry key every property
  ''' uses.
  ''' </summary>
  Protected _ConnName As String = String.Empty
  Public Property ConnName() As String
    Get
      Return _ConnName
    End Get
    Set(ByVal value As String)
      ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so a null
      ' assignment does not throw.
      _ConnName = (String.Empty & value).Trim
      ' Rebuilding the path means later reads and writes go to the new name's key; values already
      ' stored under the old name stay there and are not copied.
      _MyBaseDir = _MyRootDir & "\\" & _ConnName
    End Set
  End Property

#End Region

#Region "ConnCheckType"

  Public Property TcpConnCheckType() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmCnnChkTyp, 0)
    End Get
    Set(ByVal value As Int32)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmCnnChkTyp, value)
    End Set
  End Property

#End Region

#Region "ConnTlsType"

  Public Property TcpConnTlsType() As KsTcpTlsTypes
    Get
      Try
        ' The registry default 5 is cast straight to the enum; if the read or the cast throws, the
        ' Catch returns KsTcpTlsTypes.TLS instead.
        Return CType(_RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmCnnTlsType, 5), KsTcpTlsTypes)
      Catch ex As Exception
        Return KsTcpTlsTypes.TLS
      End Try
    End Get
    Set(ByVal value As KsTcpTlsTypes)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmCnnTlsType, CInt(value))
    End Set
  End Property

#End Region

#Region "ConnChkCertRevoc"

  Public Property TcpConnChkCertRevoc() As Boolean
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmCnnChkCertRevoc, True)
    End Get
    Set(ByVal value As Boolean)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmCnnChkCertRevoc, value)
    End Set
  End Property

#End Region

#Region "ConnDuration"

  ''' <summary>
  ''' Negative durations are stored as 0, and 0 is also the default when nothing has been written.
  ''' </summary>
  Public Property ConnDuration() As Int32 Implements IKsTcpConnData.ConnDuration
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmCnnDura, 0)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmCnnDura, value)
    End Set
  End Property

#End Region

#Region "Host"

  Public Property Host() As String Implements IKsTcpConnData.Host
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmHost, "")
    End Get
    Set(ByVal value As String)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmHost, (String.Empty & value).Trim)
    End Set
  End Property

#End Region

#Region "PingAuto"

  Public ReadOnly Property PingAuto() As Boolean Implements IKsTcpConnData.PingAuto
    Get
      ' Reads the same value as PingIntervall, so automatic pinging is on only while a positive
      ' interval is stored; setting the interval to 0 turns it off.
      Return (_RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmPingInterv, 0) > 0)
    End Get
  End Property

#End Region

#Region "PingIntervall"

  Public Property PingIntervall() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmPingInterv, 0)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmPingInterv, value)
    End Set
  End Property

#End Region

#Region "Port"

  Public Property Port() As Int32 Implements IKsTcpConnData.Port
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmPort, 0)
    End Get
    Set(ByVal value As Int32)
      ' The single-line If/Else If clamps to the valid TCP port range, for example -5 is stored as
      ' 0 and 70000 as 65535; 0 is treated by GetHttpURL as "use the scheme's default port".
      If value < 0 Then value = 0 Else If value > 65535 Then value = 65535
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmPort, value)
    End Set
  End Property

#End Region

#Region "UseSSL"

  Public Property UseSSL() As Boolean Implements IKsTcpConnData.UseSSL
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmUseSSL, True)
    End Get
    Set(ByVal value As Boolean)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmUseSSL, value)
    End Set
  End Property

#End Region

#Region "TimeOut Connect"

  Public Property TimeOutConnect() As Int32 Implements IKsTcpConnData.TimeOutConnect
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmCnnTO, 4000)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmCnnTO, value)
    End Set
  End Property

#End Region

#Region "TimeOut Send"

  Public Property TimeOutSend() As Int32 Implements IKsTcpConnData.TimeOutSend
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmSndTO, 4000)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmSndTO, value)
    End Set
  End Property

#End Region

#Region "TimeOut Receive"

  Public Property TimeOutReceive() As Int32 Implements IKsTcpConnData.TimeOutReceive
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmRecTO, 4000)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmRecTO, value)
    End Set
  End Property

#End Region

#Region "TimeOut ReceiveData"

  Public Property TimeOutReceiveData() As Int32 Implements IKsTcpConnData.TimeOutReceiveData
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmRecDTO, 250)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmRecDTO, value)
    End Set
  End Property

#End Region

#Region "TimeOut ReceiveAnswer"

  ''' <summary>
  ''' Unlike the plain timeouts, this one has a floor of 1000: writing 200 stores 1000. The default
  ''' when unset is 10000.
  ''' </summary>
  Public Property TimeOutReceiveAnswer() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmRecATO, 10000)
    End Get
    Set(ByVal value As Int32)
      If value < 1000 Then value = 1000
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmRecATO, value)
    End Set
  End Property

#End Region

#Region "TimeOut ActionTimeout"

  ''' <summary>
  ''' The setter raises anything below 1000 to 1000, and the getter defaults to 30000.
  ''' </summary>
  Public Property TimeoutAction() As Int32 Implements IKsTcpConnData.TimeoutAction
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmActnTO, 30000)
    End Get
    Set(ByVal value As Int32)
      If value < 1000 Then value = 1000
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmActnTO, value)
    End Set
  End Property

#End Region

#Region "TcpConnPingTimeOutSend"

  Public Property TimeOutPingSend() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmSndPingTO, 1000)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmSndPingTO, value)
    End Set
  End Property

#End Region

#Region "TcpConnPingTimeOutReceive"

  Public Property TimeOutPingReceive() As Int32 Implements IKsTcpConnData.TimeOutPingReceive
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmRecPingTO, 1000)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmRecPingTO, value)
    End Set
  End Property

#End Region

#Region "TcpConnPingTimeOutReceiveData"

  Public Property TimeOutReceivePingData() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmRecPingDTO, 250)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmRecPingDTO, value)
    End Set
  End Property

#End Region

#Region "TcpConnPingTimeOutReceiveAnswer"

  ''' <summary>
  ''' The default when unset, 1000, is also the smallest value the setter will store.
  ''' </summary>
  Public Property TimeOutReceivePingAnswer() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmRecPingATO, 1000)
    End Get
    Set(ByVal value As Int32)
      If value < 1000 Then value = 1000
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmRecPingATO, value)
    End Set
  End Property

#End Region

#Region "LingerTime"

  Public Property LingerTime() As Int32 Implements IKsTcpConnData.LingerTime
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmLinger, 4000)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmLinger, value)
    End Set
  End Property

#End Region

#Region "AutoReconn"

  Public Property AutoReconn() As Boolean Implements IKsTcpConnData.AutoReconn
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmReconn, True)
    End Get
    Set(ByVal value As Boolean)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmReconn, value)
    End Set
  End Property

#End Region

#Region "InfoInterv"

  Public Property InfoInterv() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmInfoInterv, 15)
    End Get
    Set(ByVal value As Int32)
      If value < 0 Then value = 0
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmInfoInterv, value)
    End Set
  End Property

#End Region

#Region "HttpBaseLink"

  Public Property HttpBaseLink() As String
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmBaseLink, "")
    End Get
    Set(ByVal value As String)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmBaseLink, (String.Empty & value).Trim)
    End Set
  End Property

#End Region

#Region "RemoteEndpoint"

  Public ReadOnly Property RemoteEndpoint() As String
    Get
      ' Each access makes two registry reads, for example Host "srv" and Port 8080 give
      ' "srv:8080"; an unset port shows as ":0".
      Return Host & ":" & Port.ToString
    End Get
  End Property

#End Region

#Region "UserName"

  Public Property UserName() As String
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmUserName, "")
    End Get
    Set(ByVal value As String)
      ' Unlike Host and HttpBaseLink, the name is written untrimmed, and it goes unchanged into
      ' the Basic credentials.
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmUserName, value)
    End Set
  End Property

#End Region

#Region "UserPwd"

  ''' <summary>
  ''' The password lives only in this field and is never written to the registry, so a new instance
  ''' starts with an empty password until it is set again.
  ''' </summary>
  Protected _UserPwd As String = String.Empty
  Public Property UserPwd() As String
    Get
      Return _UserPwd
    End Get
    Set(ByVal value As String)
      _UserPwd = (String.Empty & value).Trim
    End Set
  End Property

#End Region

#Region "UseAuthData"

  Public Property UseAuthData() As Boolean
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmUseAuth, False)
    End Get
    Set(ByVal value As Boolean)
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmUseAuth, value)
    End Set
  End Property

#End Region

#Region "SizeSendBuffer"

  Public Property SizeSendBuffer() As Int32 Implements IKsTcpConnData.SizeSendBuffer
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmPrgSndBffSize, 10240)
    End Get
    Set(ByVal value As Int32)
      If value < 1024 Then value = 1024
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmPrgSndBffSize, value)
    End Set
  End Property

#End Region

#Region "SizeReceiveBuffer"

  Public Property SizeReceiveBuffer() As Int32
    Get
      Return _RegHld.ReadKey(_IsUsr, _MyBaseDir, cPrmPrgRecBffSize, 10240)
    End Get
    Set(ByVal value As Int32)
      If value < 1024 Then value = 1024
      _RegHld.WriteKey(_IsUsr, _MyBaseDir, cPrmPrgRecBffSize, value)
    End Set
  End Property

#End Region

#Region "Ctor"

  ''' <summary>
  ''' Rejects a name that is empty or only whitespace with ArgumentException; the root stays empty.
  ''' </summary>
  Public Sub New(ByVal xConnName As String)
    MyBase.New()
    _ConnName = (String.Empty & xConnName).Trim
    If String.IsNullOrEmpty(_ConnName) Then Throw New ArgumentException("No valid hostname", "xHostName")
    _MyBaseDir = _MyRootDir & "\\" & _ConnName
  End Sub

  ''' <summary>
  ''' Same name check as the single-argument constructor, but the trimmed RootDir becomes the prefix
  ''' of the base path.
  ''' </summary>
  Public Sub New(ByVal RootDir As String, ByVal xConnName As String)
    MyBase.New()
    _ConnName = (String.Empty & xConnName).Trim
    If String.IsNullOrEmpty(_ConnName) Then Throw New ArgumentException("No valid hostname", "xHostName")

    _MyRootDir = (String.Empty & RootDir).Trim

    _MyBaseDir = _MyRootDir & "\\" & _ConnName
  End Sub

#End Region

#Region "Functions"

  ''' <summary>
  ''' ret the coded auth data...
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Function GetCodedUserAuth() As String Implements IKsTcpConnData.GetCodedUserAuth
    ' Delegates to mode 0 of the overridable overload.
    Return GetCodedUserAuth(0)
  End Function

  ''' <summary>
  ''' ret the coded auth data...
  ''' </summary>
  ''' <param name="Mode">calculation mode</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Overridable Function GetCodedUserAuth(ByVal Mode As Int32) As String Implements IKsTcpConnData.GetCodedUserAuth
    ' Every mode currently produces the same header, Basic plus Base64 of UTF-8 "name:password";
    ' for example name "a" and password "b" give "a:b", then "Basic YTpi". An empty name and
    ' password still give "Basic Og==". Any exception yields an empty string.
    Try
      GetCodedUserAuth = String.Empty
      Select Case Mode
        Case 0
          GetCodedUserAuth = "Basic " & SC.ToBase64String(New System.Text.UTF8Encoding().GetBytes(UserName & ":" & _UserPwd))
        Case Else
          GetCodedUserAuth = "Basic " & SC.ToBase64String(New System.Text.UTF8Encoding().GetBytes(UserName & ":" & _UserPwd))
      End Select

    Catch ex As Exception
      GetCodedUserAuth = String.Empty
    End Try
  End Function

  Public Function GetHttpURL() As String Implements IKsTcpConnData.GetHttpURL
    Try
      Dim Back As String = String.Empty

      ' The scheme depends only on UseSSL; the host is appended as stored, with no check.
      Back = If(UseSSL, "HTTPS://", "HTTP://")
      Back &= Host
      ' When no port is stored, this assigns through the Port property, so 443 or 80 is also
      ' written to the registry, and later reads see that port rather than 0.
      If Port = 0 Then
        If UseSSL Then
          Port = 443
        Else
          Port = 80
        End If
      End If
      Back &= ":" & Port.ToString & "/"
      Dim Base As String = HttpBaseLink
      If Not String.IsNullOrEmpty(Base) Then
        If Base.StartsWith("/") Then Base = Base.Substring(1)
      End If
      Back &= Base
      Return Back
    Catch ex As Exception
      ' Any failure while reading the settings returns an empty string rather than a partial URL.
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Löscht den Netzwerkeintrag...
  ''' </summary>
  ''' <remarks></remarks>
  Public Function Delete() As Boolean
    Try
      ' A key that does not exist counts as already deleted, so the method returns True without
      ' calling DeleteKey.
      Delete = True
      ' The existence check uses the full base path, but the delete is issued against the root
      ' with the connection name as the subkey. The result of DeleteKey becomes the return value,
      ' and an exception gives False.
      If _RegHld.KeyExists(_IsUsr, _MyBaseDir) Then Delete = _RegHld.DeleteKey(_IsUsr, _MyRootDir, _ConnName, True)

    Catch ex As Exception
      Delete = False
    End Try
  End Function

#End Region

End Class
End Namespace
