' Serves DEX2 clients over HTTP: HandleRequest checks the content type, then dispatches by URI and
' method to handlers that open and close a session, verify user and encryption, accept request
' data as tasks, and report task results, states and aborts. Each handler fills a KsDx2Response,
' which SetDxRespToHttpResp serializes into the UTF-8 body of the HTTP response. HandleOPEN must
' come first: it sets _IsConnected and issues the check string _CryptChkStr that HandleCHKUSRCRYPT
' later compares, using _CryptObj built from the user's password. Tasks live in the collection set
' through TaskControler and are locked while read or changed. Further methods serve files, error
' pages and request echoes.
Imports ObleZa.Common.Server.DEX2
Imports ObleZa.Common.Server.CommonTransp
Imports System.Text

Namespace Http
    ''' <summary>
    ''' Per-instance fields carry the session of the client talking to this worker, so what each
    ''' handler sees depends on earlier calls made on the same instance. Protected Overridable
    ''' handlers let a derived class replace single steps such as opening, polling, file reading or
    ''' content-type mapping without touching the dispatch.
    ''' </summary>
    Public Class KsHttpDex2SvrCltStdWorker
        Implements IKsHttpWorker

        ''' <summary>
        ''' Subfolder below _MyDir that ReadErrorSite searches first for Code_&lt;status&gt;.htm
        ''' pages, before falling back to _MyDir itself.
        ''' </summary>
        Private Const cERRSITEDIR As String = "HTMLSeiten\"
        ''' <summary>
        ''' File name that HttpGET answers with an echo of the request instead of a file; only the
        ''' file-name part of the path is compared, case-insensitively, so it matches in any
        ''' directory.
        ''' </summary>
        Private Const cDBGREQ As String = "EchoReq.dbg"
        ''' <summary>
        ''' Suffix that marks a debug request in HttpGET: it is cut off before the file lookup, and
        ''' for HTML files an echo of the request is inserted before the closing body tag.
        ''' </summary>
        Private Const cDBGEXT As String = ".KsDebug"

        ''' <summary>
        ''' Exception caught by the most recent handler; HandleRequest clears it at the start of
        ''' every call, so HasException reflects only the current request.
        ''' </summary>
        Protected _LastExt As Exception
        ''' <summary>
        ''' Logging wrapper used by every handler; a real logger is attached only through the Logger
        ''' property, and only when it is a KsTcpSvrCommonLogger.
        ''' </summary>
        Protected _Logger As New KsTcpSvrCommLogWrapper
        Protected _Settings As KsSvrHttpSvrConfig

        ''' <summary>
        ''' Host table for HttpGET; keys are matched against the lower-cased request host, and an
        ''' empty table means every request is served from _BaseDir directly.
        ''' </summary>
        Protected _Hosts As New KsHttpHosts
        ''' <summary>
        ''' Root directory for served files; WebBaseDir keeps it either empty or ending in a
        ''' backslash, which HttpGET relies on when appending host directories.
        ''' </summary>
        Protected _BaseDir As String = String.Empty
        ''' <summary>
        ''' Application base directory, the root under which ReadErrorSite looks for error pages.
        ''' </summary>
        Protected _MyDir As String = System.AppDomain.CurrentDomain.BaseDirectory

        ''' <summary>
        ''' Server version text inserted into error pages in place of the $$SVR$$ placeholder.
        ''' </summary>
        Protected _ThisServer As String = GblValues.ServerVersDX2H

        ''' <summary>
        ''' True only between a successful HandleOPEN and the next HandleCLOSE; the IsAlive, POLL,
        ''' Request, TaskAbort, TastStates and ChkUsr routes answer HTTP 401 while it is False.
        ''' </summary>
        Protected _IsConnected As Boolean = False
        ''' <summary>
        ''' User ID taken from the last decoded connection-open message that carried a non-empty ID.
        ''' </summary>
        Protected _UserID As String = String.Empty

        ''' <summary>
        ''' Encryption object for the current user, set by HandleCHKUSRCRYPT from the user's
        ''' password, or Nothing when no user list exists; request decoding, new remote tasks and
        ''' poll result replies all use it.
        ''' </summary>
        Protected _CryptObj As IKsDx2CryptionInterf = Nothing
        ''' <summary>
        ''' Random Base64 check string issued by HandleOPEN; a later UserCheck message succeeds only
        ''' if its decrypted check content equals this exact string, so a client must open the
        ''' connection before checking its user.
        ''' </summary>
        Protected _CryptChkStr As String = String.Empty

        ''' <summary>
        ''' Task collection supplied through TaskControler and used by the request, poll, abort and
        ''' state handlers; HandleRQST locks it so the test for an existing TaskID and the insertion
        ''' happen as one step for callers taking the same lock.
        ''' </summary>
        Protected _Dx2TaskObjects As KsDx2TaskObjCollection
        ''' <summary>
        ''' User list consulted by both user checks; when it is Nothing the checks skip the user
        ''' lookup entirely and no encryption object is created.
        ''' </summary>
        Protected _NetUser As KsNetUserDict

        ''' <summary>
        ''' Standardconstructor
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Reports False, matching MyClone, which returns Nothing instead of a copy.
        ''' </summary>
        Public ReadOnly Property CanClone() As Boolean Implements IKsHttpWorker.CanClone
            Get
                Return False
            End Get
        End Property

        Public Event ConnectionNotify As KsSvrWorkerEventHandler Implements IKsHttpWorker.ConnectionNotify

#Region " Requesthandler "

        ''' <summary>
        ''' Entry point for every HTTP request. Any exception in the dispatch is logged, stored in
        ''' _LastExt and turned into a fresh response with status 500; the Finally block then fills
        ''' an empty status message from the status code, so every response leaves with a message.
        ''' Example: a POST to /DEX2/POLL answers 405 with an Allow header of PUT, and its message
        ''' comes from GetHttpStatusMsg(405).
        ''' </summary>
        Public Function HandleRequest(ByVal Request As KsHttpRequest) As KsHttpResponse Implements IKsHttpWorker.HandleRequest

            ' === Main request handling ===

            Dim Resp As New KsHttpResponse

            ' Cleared per call so HasException and LastException describe only this request, not
            ' an earlier one handled by the same instance.
            _LastExt = Nothing

            Try
                ' --- Typ checken
                If Not Request.ContentType.Equals("xApplication/DEX2") Then
                    ' --- Ist evtl. Old-Style Request (Req/Resp in UTF8 im body)
                    Dim DecObj As New KSSimpleContent
                    ' Bodies without the exact DEX2 content type must at least carry a header that
                    ' KSSimpleContent can parse from the ISO-8859-1 text; otherwise the request is
                    ' refused with 415 before any URI is looked at.
                    If Not DecObj.HeaderFromContentString(Request.ContentISO8859_1) Then
                        KsHttpHelpers.SetHttpStatus(Resp, 415)
                        Return Resp
                    End If
                    ' --- Check URI
                    If Not Request.URI.Equals("DEX/REQUEST") Then
                        ' After the header check, the only URI allowed without the DEX2 content
                        ' type is DEX/REQUEST, so such requests can reach only ExtendedDEXMethods
                        ' below; the comparison is case-sensitive and the URI has no leading
                        ' slash.
                        KsHttpHelpers.SetHttpStatus(Resp, 415)
                        Return Resp
                    End If
                End If

                ' --- URI Decoding
                Select Case Request.URI
                    ' Each DEX2 URI accepts exactly one HTTP method; any other method gets 405
                    ' plus an Allow header naming the accepted one. The status is preset to 200
                    ' and is overwritten only when a step fails or a handler returns its own
                    ' response.
                    Case "/DEX2/ConnClose"

                        If Request.Method = KsHttpMethods.KsPOST Then

                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)

                            ' --- UserCheck (open possible, because only DEX2.2)
                            HandleUSRCHCK(Request.ContentUTF8, False, False, "")

                            ' --- RequestDataDecoding
                            Dim DexObj As KsDx2ConnClose = Nothing
                            ' For a body that decodes as CloseConn, the user check above returns
                            ' 410, since CloseConn is not among the types it accepts; its result
                            ' is not used, so a close is decided only by this decoding. Both
                            ' outcomes drop keep-alive so the HTTP connection ends along with the
                            ' session.
                            If Not DecodeRequest(Request.ContentUTF8, DexObj) Then
                                KsHttpHelpers.SetHttpStatus(Resp, 400)
                                Resp.KeepAlive = False
                            Else
                                ' HandleCLOSE replaces the preset response and clears
                                ' _IsConnected, after which the work routes answer 401 until the
                                ' next open.
                                Resp = HandleCLOSE()
                                Resp.KeepAlive = False
                            End If
                        Else
                            ' Only POST accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "POST"
                        End If
                    Case "/DEX2/IsAlive"
                        ' IsAlive runs no user check; it needs only a decodable Dx2Alive body and
                        ' an open connection, then answers with DEX2 status 201.
                        If Request.Method = KsHttpMethods.KsPOST Then
                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            ' --- RequestDataDecoding
                            Dim DexObj As KsDx2IsAlive = Nothing
                            ' The IsAlive overload of DecodeRequest leaves DexObj as Nothing even
                            ' on success, so only its Boolean result is used here.
                            If Not DecodeRequest(Request.ContentUTF8, DexObj) Then
                                KsHttpHelpers.SetHttpStatus(Resp, 400)
                            ElseIf Not _IsConnected Then
                                KsHttpHelpers.SetHttpStatus(Resp, 401) ' --- missing/invalid open conn
                            Else
                                Resp = HandleALIVE()
                            End If
                        Else
                            ' Only POST accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "POST"
                        End If
                    Case "/DEX2/ConnOpen"
                        ' Opening is the only route that passes LogIn as True, so the user log
                        ' records a login attempt; Work is False, so each outcome goes to the
                        ' per-user log through AddUserEntry.
                        If Request.Method = KsHttpMethods.KsPUT Then
                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            ' --- UserCheck
                            Dim DexObj As KsDx2ConnOpen = Nothing
                            Dim ErrID As Integer = HandleUSRCHCK(Request.ContentUTF8, True, False, "")
                            ' A non-zero code from the user check is a DEX2 status such as 414 (no
                            ' user ID), 415 (unknown), 416 (locked) or 417 (not valid now); it is
                            ' wrapped in a KsDx2Response so the client finds it in the body while
                            ' the HTTP status stays 200.
                            If ErrID = 0 Then
                                ' --- RequestDataDecoding
                                If Not DecodeRequest(Request.ContentUTF8, DexObj) Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 400)
                                Else
                                    Resp = HandleOPEN(DexObj)
                                    ' Keep-alive is forced on after HandleOPEN, overriding the
                                    ' False that HandleOPEN sets when serialization fails.
                                    Resp.KeepAlive = True
                                End If
                            Else
                                Dim TmpResp As New KsDx2Response
                                KsDx2Helpers.SetDx2Status(TmpResp, ErrID)
                                SetDxRespToHttpResp(TmpResp, Resp)
                            End If
                        Else
                            ' Only PUT accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "PUT"
                        End If
                    Case "/DEX2/POLL"
                        ' POLL, TaskAbort and TastStates pass Work as True, so user-check failures
                        ' go to the Dx2 trace log rather than the per-user log, and a successful
                        ' check writes no user entry.
                        If Request.Method = KsHttpMethods.KsPUT Then
                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            ' --- UserCheck
                            Dim DexObj As KsDx2DataPoll = Nothing
                            Dim ErrID As Integer = HandleUSRCHCK(Request.ContentUTF8, False, True, "")
                            If ErrID = 0 Then
                                ' --- RequestDataDecoding
                                If Not DecodeRequest(Request.ContentUTF8, DexObj) Then
                                    ' Decoding is tested before the session, so a malformed body
                                    ' answers 400 even when no connection is open.
                                    KsHttpHelpers.SetHttpStatus(Resp, 400)
                                ElseIf Not _IsConnected Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 401) ' --- missing/invalid open conn
                                Else
                                    Resp = HandlePOLL(DexObj)
                                End If
                            Else
                                Dim TmpResp As New KsDx2Response
                                KsDx2Helpers.SetDx2Status(TmpResp, ErrID)
                                SetDxRespToHttpResp(TmpResp, Resp)
                            End If
                        Else
                            ' Only PUT accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "PUT"
                        End If
                    Case "/DEX2/Request"
                        ' Request bodies go through HandleCHKUSRCRYPT instead of HandleUSRCHCK: it
                        ' checks the user and decrypts the payload into DexObj, and on failure it
                        ' has already written the error into Resp, so nothing more is done here.
                        If Request.Method = KsHttpMethods.KsPUT Then
                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            ' --- UserCheck
                            Dim DexObj As KsDx2Request = Nothing
                            If HandleCHKUSRCRYPT(Request.ContentUTF8, False, True, DexObj, Resp) = 0 Then
                                ' The session test comes after decryption, so valid data sent
                                ' without an open session still answers 401 rather than a DEX2
                                ' error.
                                If Not _IsConnected Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 401) ' --- missing/invalid open conn
                                Else
                                    Resp = HandleRQST(DexObj)
                                End If
                            End If
                        Else
                            ' Only PUT accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "PUT"
                        End If
                    Case "/DEX2/TaskAbort"
                        If Request.Method = KsHttpMethods.KsPUT Then
                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            ' --- UserCheck
                            Dim DexObj As KsDx2TaskAbort = Nothing
                            Dim ErrID As Integer = HandleUSRCHCK(Request.ContentUTF8, False, True, "")
                            If ErrID = 0 Then
                                ' --- RequestDataDecoding
                                If Not DecodeRequest(Request.ContentUTF8, DexObj) Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 400)
                                ElseIf Not _IsConnected Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 401) ' --- missing/invalid open conn
                                Else
                                    Resp = HandleTSKABRT(DexObj)
                                End If
                            Else
                                Dim TmpResp As New KsDx2Response
                                KsDx2Helpers.SetDx2Status(TmpResp, ErrID)
                                SetDxRespToHttpResp(TmpResp, Resp)
                            End If
                        Else
                            ' Only PUT accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "PUT"
                        End If
                    ' The URI must match this spelling exactly to reach HandleTSKSTATE; unlike the
                    ' Request route, the state query uses POST.
                    Case "/DEX2/TastStates"
                        If Request.Method = KsHttpMethods.KsPOST Then
                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            ' --- UserCheck
                            Dim DexObj As KsDx2TaskStates = Nothing
                            Dim ErrID As Integer = HandleUSRCHCK(Request.ContentUTF8, False, True, "")
                            If ErrID = 0 Then
                                ' --- RequestDataDecoding
                                If Not DecodeRequest(Request.ContentUTF8, DexObj) Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 400)
                                ElseIf Not _IsConnected Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 401) ' --- missing/invalid open conn
                                Else
                                    Resp = HandleTSKSTATE(DexObj)
                                End If
                            Else
                                Dim TmpResp As New KsDx2Response
                                KsDx2Helpers.SetDx2Status(TmpResp, ErrID)
                                SetDxRespToHttpResp(TmpResp, Resp)
                            End If
                        Else
                            ' Only POST accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "POST"
                        End If
                    Case "/DEX2/ChkUsr"
                        ' ChkUsr performs only the user and encryption check: a UserCheck body
                        ' whose check content equals _CryptChkStr leaves DEX2 status 203 in Resp,
                        ' and the session test afterwards can still turn the HTTP status into 401.
                        If Request.Method = KsHttpMethods.KsPUT Then
                            ' --- HeaderMessage
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            ' --- UserCheck
                            Dim DexObj As KsDx2Request = Nothing
                            ' A Dx2Rqst body also passes this check and is decoded into DexObj,
                            ' but this route does nothing further with it.
                            If HandleCHKUSRCRYPT(Request.ContentUTF8, False, True, DexObj, Resp) = 0 Then
                                ' --- Userverify worked, (if user not connected -> defered error (err 401))
                                If Not _IsConnected Then
                                    KsHttpHelpers.SetHttpStatus(Resp, 401) ' --- missing/invalid open conn
                                End If
                            End If
                            ' --- Header erledigt -> resp ist o.k.
                        Else
                            ' Only PUT accept methode
                            KsHttpHelpers.SetHttpStatus(Resp, 405)
                            Resp.Headers(KsHttpHeaderFields.KsAllow) = "PUT"
                        End If
                    Case "DEX/REQUEST"
                        ' Old-style requests are handed entirely to ExtendedDEXMethods, which
                        ' answers 501 unless a derived class overrides it.
                        Resp = ExtendedDEXMethods(Request)
                    ' Any other URI, including plain file paths, goes to ExtendedHTTPMethods,
                    ' which answers 404 in this class.
                    Case Else
                        ' --- The Dex2 uri's (and therefore the mehodes to place new requests) are managed. If not a dex-uri has been requested and this wss not a http get
                        '     request itis an upnown request, or a new implementeed extended method (but not good implemented here!). 
                        '     -> All other but the standard-http and the extended-dex methods must be implemented in the derived class!
                        Resp = ExtendedHTTPMethods(Request)
                End Select

            Catch ex As Exception
                ' Reached by failures in the checks before dispatch and in handlers without their
                ' own Try, such as HandleOPEN, HandleCLOSE and HandleALIVE; the partial response
                ' is discarded.
                _LastExt = ex
                _Logger.AddTraceEntry("KsHttpDex2SvrCltStdWorker.HandleRequest: Execption -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Resp = New KsHttpResponse
                Resp.StatusCode = 500
                Resp.StatusMsg = "Mainhandler error!"
            Finally
                ' Fills the message for any code left without one, including responses returned by
                ' handlers and overrides.
                If Resp.StatusMsg.Length = 0 Then Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)
            End Try

            Return Resp
        End Function

        Public ReadOnly Property HasException() As Boolean Implements IKsHttpWorker.HasException
            Get
                Return Not _LastExt Is Nothing
            End Get
        End Property

        Public ReadOnly Property LastException() As Exception Implements IKsHttpWorker.LastException
            Get
                Return _LastExt
            End Get
        End Property

        Public WriteOnly Property Logger() As Common.Server.IKsHttpLogger Implements IKsHttpWorker.Logger
            Set(ByVal Value As Common.Server.IKsHttpLogger)
                ' A logger of any other IKsHttpLogger type is ignored silently, leaving the
                ' wrapper as it was.
                If TypeOf Value Is KsTcpSvrCommonLogger Then _Logger.Logger = CType(Value, KsTcpSvrCommonLogger)
            End Set
        End Property

        Public Function MyClone() As IKsHttpWorker Implements IKsHttpWorker.MyClone
            Return Nothing
        End Function

        Public Event ServerNotify As KsSvrWorkerEventHandler Implements IKsHttpWorker.ServerNotify

        ''' <summary>
        ''' Not implemented! Only baseClass-Function.
        ''' </summary>
        ''' <remarks>
        ''' This Function is abstract at baseclass and never called from the
        ''' servercore. The overlaoded version (for serversoftware) is adjusted
        ''' to the certain requirements of the serversoftware.
        ''' </remarks>
        Public Function SetAdditionalObjects(ByVal AddObj As Object, ByVal ObjID As String) As Boolean Implements IKsHttpWorker.SetAdditionalObjects

        End Function

        Public WriteOnly Property Settings() As KsSvrHttpSvrConfig Implements IKsHttpWorker.Settings
            Set(ByVal Value As KsSvrHttpSvrConfig)
                ' Any non-Nothing value already has the declared type, so in effect every value,
                ' including Nothing, is stored as given.
                If Value Is Nothing Then
                    _Settings = Nothing
                ElseIf TypeOf (Value) Is KsSvrHttpSvrConfig Then
                    _Settings = Value
                End If
            End Set
        End Property

        ''' <summary>
        ''' The value is discarded; the user checks read _NetUser, which is filled through UserList
        ''' or NetUserList.
        ''' </summary>
        Public WriteOnly Property UserAdminObj() As Common.Server.IKsDexUserAdminObject Implements IKsHttpWorker.UserAdminObj
            Set(ByVal Value As Common.Server.IKsDexUserAdminObject)

            End Set
        End Property

        ''' <summary>
        ''' Rebuilds _NetUser from an old-style user dictionary: each IKsDexUser is copied into a
        ''' new IKsNetUser through SetOldDexVals with an empty fourth argument, and only users for
        ''' which that call returns True are added. A Nothing value leaves the current list
        ''' untouched.
        ''' </summary>
        Public WriteOnly Property UserList() As Generic.Dictionary(Of String, Common.Server.IKsDexUser) Implements IKsHttpWorker.UserList
            Set(ByVal Value As Generic.Dictionary(Of String, Common.Server.IKsDexUser))
                ' Any exception ends the rebuild silently, which can leave only the users added
                ' before it.
                Try
                    If Value Is Nothing Then Exit Property
                    ' An existing dictionary is cleared in place rather than replaced, so a
                    ' dictionary handed in earlier through NetUserList is emptied and refilled as
                    ' well.
                    If _NetUser Is Nothing Then
                        _NetUser = New Server.KsNetUserDict
                    Else
                        ' --- instance used only by a single servermanager -> Can clear! (new Server.KsNetUserDict)
                        _NetUser.Clear()
                    End If
                    For Each ActOldUsr As Common.Server.IKsDexUser In Value.Values
                        Dim ActUsr As Common.Server.IKsNetUser = _NetUser.GetNewInstance
                        With ActOldUsr
                            If ActUsr.SetOldDexVals(.UserID, .UserName, .UserPwd, "", .IsOp, .IsLocked) Then _NetUser.AddUser(ActUsr)
                        End With ' ActOldUsr
                    Next ' ActOldUsr
                Catch ex As Exception
                    ' --- unexpected error, just ignore!
                End Try
            End Set
        End Property

        Public WriteOnly Property HostDict() As KsHttpHosts Implements IKsHttpWorker.HostDict
            Set(ByVal Value As KsHttpHosts)
                If Value Is Nothing Then
                    ' An empty table instead of Nothing keeps the Count test in HttpGET working;
                    ' with no hosts every file is served from _BaseDir.
                    _Hosts = New KsHttpHosts
                Else
                    _Hosts = Value
                End If
            End Set
        End Property

        Public WriteOnly Property WebBaseDir() As String Implements IKsHttpWorker.WebBaseDir
            Set(ByVal Value As String)
                ' Concatenating with String.Empty turns Nothing into an empty string; a non-empty
                ' path gains a trailing backslash, so files becomes files\ while an empty value
                ' stays empty and leaves HttpGET without a host directory.
                _BaseDir = String.Empty & Value
                If _BaseDir.Length > 0 And Not _BaseDir.EndsWith("\") Then _BaseDir &= "\"
            End Set
        End Property

        Public WriteOnly Property TaskControler() As KsDx2TaskObjCollection
            Set(ByVal Value As KsDx2TaskObjCollection)
                ' Without a collection, POLL, TaskAbort and TastStates answer DEX2 400 and Request
                ' answers DEX2 503.
                _Dx2TaskObjects = Value
            End Set
        End Property

        Public WriteOnly Property NetUserList() As KsNetUserDict
            Set(ByVal Value As KsNetUserDict)
                ' Replaces the user dictionary outright, unlike UserList, which converts old-style
                ' users and refills the existing dictionary.
                _NetUser = Value
            End Set
        End Property

        ''' <summary>
        ''' This is the place to implement new (http) methodes. Some standard-dex extensions can be implemented inside the same class
        ''' (DEX7 does it as example), but a new methode why it is not implemented in the first (base)class. An example for extended 
        ''' HTTP methodes: the versiongroup DEX (for cimunication on dex2.7 and higher) implements a few extensions (it is a variant of
        ''' WebDAV). If a hee HTTP methodes should be implemented (i.e. as WebDAV), this can be done here. It is possible to dispatch the
        '''  handling to other classes.
        ''' </summary>
        ''' <remarks>
        ''' Here the code of this base class cal only retrun a http-status 404. It is possible to ovveride this function to implement
        ''' solutions possible with a normal webserver.
        ''' The versiongroup Dex2 implements the extended Dex-standard-methodes inside this class and the virtual functions (the calls
        ''' of the extendedRequestHandler).
        ''' </remarks>
        Protected Overridable Function ExtendedHTTPMethods(ByVal Request As KsHttpRequest) As KsHttpResponse
            ' Base answer for URIs no DEX2 route matches: status 404 through SetHttpStatus and no
            ' body.
            Dim Resp As New KsHttpResponse

            KsHttpHelpers.SetHttpStatus(Resp, 404)

            Return Resp
        End Function

        ''' <summary>
        ''' This function can be overloded to implement special (extended) DEX-methods of the versiongroup DEX2.
        ''' </summary>
        ''' <remarks>
        ''' This function will be called by the main requesthandler for the
        ''' old-style URI "DEX/REQUEST".
        ''' </remarks>
        Protected Overridable Function ExtendedDEXMethods(ByVal Request As KsHttpRequest) As KsHttpResponse

            ' Sets only the code 501; the Finally block in HandleRequest fills the status message.
            Dim Resp As New KsHttpResponse

            Resp.StatusCode = 501

            Return Resp
        End Function

        ''' <summary>
        ''' Answers IsAlive with HTTP 200 and DEX2 status 201 in the body; a serialization failure
        ''' turns it into 500 with no body and no content type. Keep-alive is set in both cases.
        ''' </summary>
        Private Function HandleALIVE() As KsHttpResponse

            Dim Resp As New KsHttpResponse
            Resp.StatusCode = 200
            Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)

            Dim DxRESP As New KsDx2Response
            DxRESP.Status = 201
            DxRESP.StatusMsg = KsDx2Helpers.GetDx2StatusMsg(DxRESP.Status)

            If Not DxRESP.ToSendData(Resp.ContentUTF8) Then
                Resp.StatusCode = 500
                Resp.StatusMsg = "Serialisation of DEX-response-data FAILED!"
                Resp.ContentUTF8 = String.Empty
                Resp.ContentType = Nothing
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleALIVE: Serialisation ERROR dex2-response")
            Else
                Resp.ContentType = "Dx2Resp"
            End If

            Resp.KeepAlive = True

            Return Resp

        End Function

        ''' <summary>
        ''' Starts the session: a fresh check string is sent as ContentData of type OpenInfo and
        ''' stored in _CryptChkStr for later UserCheck comparisons. _IsConnected turns True only if
        ''' the response serializes; on failure the session stays closed and keep-alive is dropped,
        ''' though HandleRequest sets it back on.
        ''' </summary>
        Protected Overridable Function HandleOPEN(ByVal DxObj As KsDx2ConnOpen) As KsHttpResponse
            Dim Resp As New KsHttpResponse
            Resp.StatusCode = 200
            Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)

            Dim DxRESP As New KsDx2Response
            DxRESP.Status = 200
            DxRESP.StatusMsg = KsDx2Helpers.GetDx2StatusMsg(DxRESP.Status)

            ' Each open replaces the previous string, so a check string from an earlier session no
            ' longer matches in HandleCHKUSRCRYPT.
            _CryptChkStr = GetCryptChkStr()
            DxRESP.ContentData = _CryptChkStr
            DxRESP.ContentDataType = "OpenInfo"
            If Not DxRESP.ToSendData(Resp.ContentUTF8) Then
                Resp.StatusCode = 500
                Resp.StatusMsg = "Serialisation of DEX-response-data FAILED!"
                Resp.ContentUTF8 = String.Empty
                Resp.ContentType = Nothing
                Resp.KeepAlive = False
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleOPEN: Serialisation ERROR dex2-response")
            Else
                Resp.ContentType = "Dx2Resp"
                Resp.KeepAlive = True
                _IsConnected = True
                _Logger.AddTraficEntryDx2("KsHttpDex2SvrCltStdWorker.HandleOPEN:  Connection OPEN")
            End If

            Return Resp

        End Function

        ''' <summary>
        ''' Ends the session: _IsConnected is cleared before serializing, so the session ends even
        ''' when building the DEX2 202 reply fails and the client receives 500.
        ''' </summary>
        Protected Overridable Function HandleCLOSE() As KsHttpResponse
            Dim Resp As New KsHttpResponse
            Resp.StatusCode = 200
            Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)

            Dim DxRESP As New KsDx2Response
            DxRESP.Status = 202
            DxRESP.StatusMsg = KsDx2Helpers.GetDx2StatusMsg(DxRESP.Status)

            Resp.KeepAlive = False
            _IsConnected = False
            If Not DxRESP.ToSendData(Resp.ContentUTF8) Then
                Resp.StatusCode = 500
                Resp.StatusMsg = "Serialisation of DEX-response-data FAILED!"
                Resp.ContentUTF8 = String.Empty
                Resp.ContentType = Nothing
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleCLOSE: Serialisation ERROR dex2-response")
            Else
                Resp.ContentType = "Dx2Resp"
                _Logger.AddTraficEntryDx2("KsHttpDex2SvrCltStdWorker.HandleCLOSE:  Connection CLOSE")
            End If

            Return Resp
        End Function

        ''' <summary>
        ''' Delivers the next state of one task. The chain of tests under the task lock picks the
        ''' DEX2 status: error details 401, abort pending 405, abort done 406, result data 213 or
        ''' 219, still working 212. The order matters: a task with an error reports it even when
        ''' aborted, and an abort is reported before any remaining data.
        ''' </summary>
        Protected Overridable Function HandlePOLL(ByVal DexObj As KsDx2DataPoll) As KsHttpResponse
            Dim Resp As New KsHttpResponse

            Try
                ' --- Standardantwort
                KsHttpHelpers.SetHttpStatus(Resp, 200)

                Dim DexaRESP As New KsDx2Response
                ' Without a task collection, or with an unknown TaskID, the reply is DEX2 400 and
                ' no task is locked.
                If _Dx2TaskObjects Is Nothing Then
                    KsDx2Helpers.SetDx2Status(DexaRESP, 400)
                ElseIf Not _Dx2TaskObjects.ContainsTask(DexObj.TaskID) Then
                    ' --- Task unknown
                    DexaRESP.Status = 400
                    DexaRESP.StatusMsg = KsDx2Helpers.GetDx2StatusMsg(DexaRESP.Status)
                    _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandlePOLL: Task """ & DexObj.TaskID & """ unknown")
                Else
                    Dim ProxyTask As KsDx2TaskObjProxy
                    ' Item yields local tasks; when it returns Nothing the proxy of a remote task
                    ' is used instead. If both are Nothing, SyncLock throws and the catch answers
                    ' HTTP 500.
                    Dim TaskToHandle As KsDx2TaskObj = _Dx2TaskObjects.Item(DexObj.TaskID)
                    If TaskToHandle Is Nothing Then
                        ProxyTask = _Dx2TaskObjects.ItemProxy(DexObj.TaskID)
                        TaskToHandle = ProxyTask
                        _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandlePOLL: Task """ & DexObj.TaskID & """ is remote task")
                    End If
                    ' Locking the task object keeps other threads holding the same lock from
                    ' changing its state while the flags below are read and a data part is taken.
                    SyncLock TaskToHandle
                        With TaskToHandle
                            If .TaskInfo.TaskHasError Then
                                ' --- Fehlerdetails!
                                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandlePOLL: Task """ & DexObj.TaskID & """ has ERROR")
                                ' The error info is built from the task info; only a non-zero
                                ' ErrNr produces a 401 reply, otherwise DexaRESP stays as created.
                                ' If serialising the details fails, status 401 still goes out with
                                ' empty content.
                                Dim ZWO As New KsDx2ErrorInfo(.TaskInfo)
                                If ZWO.ErrNr <> 0 Then
                                    KsDx2Helpers.SetDx2Status(DexaRESP, 401)
                                    DexaRESP.ContentDataType = ZWO.Dx2DataType
                                    DexaRESP.TaskID = .TaskInfo.TaskID
                                    If Not ZWO.ToDataString(DexaRESP.ContentData) Then
                                        DexaRESP.ContentData = String.Empty
                                        DexaRESP.ContentDataType = String.Empty
                                    End If
                                End If
                            ' AbortTask set while TaskAborted is not yet confirmed means the abort
                            ' is still pending: the reply is 405 without data.
                            ElseIf .TaskInfo.AbortTask And Not .TaskInfo.TaskAborted Then
                                ' --- Abbruch soll ausgeführt werden
                                KsDx2Helpers.SetDx2Status(DexaRESP, 405)
                                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandlePOLL: Task """ & DexObj.TaskID & """ is set to abort")
                            ElseIf .TaskInfo.TaskAborted Then
                                ' --- Abbruch ist bestätigt -> Info steht kurz als resonse bei (erste Ausgabe der Statusinfo)
                                KsDx2Helpers.SetDx2Status(DexaRESP, 406)
                                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandlePOLL: Task """ & DexObj.TaskID & """ is aborted")
                            ' Worked example: a ready task with two parts left answers 213 with
                            ' the first, since CountRespData is not below 2; the next poll, with
                            ' one part left, answers 219 with the second. A task not yet ready but
                            ' already holding data also answers 213.
                            ElseIf .TaskInfo.TaskIsReady Or .HasResponseData Then
                                If .TaskInfo.TaskIsReady And .CountRespData < 2 Then
                                    DexaRESP.Status = 219
                                Else
                                    DexaRESP.Status = 213
                                End If
                                DexaRESP.StatusMsg = KsDx2Helpers.GetDx2StatusMsg(DexaRESP.Status)
                                ' NextResponseData hands out one part per poll; DataStart and
                                ' DataEnd tell the client where the part belongs. A Nothing part
                                ' leaves the position and content fields unset.
                                Dim PartToSend As KsDx2DataPart = .NextResponseData
                                If Not PartToSend Is Nothing Then
                                    DexaRESP.DataPosStart = PartToSend.DataStart
                                    DexaRESP.DataPosEnd = PartToSend.DataEnd
                                    DexaRESP.ContentData = PartToSend.Data
                                End If
                                DexaRESP.ContentDataType = .ResponseDataType
                                DexaRESP.TaskCurrent = .TaskInfo.TaskCurrent
                                DexaRESP.TaskMax = .TaskInfo.TaskMax
                                DexaRESP.TaskID = .TaskInfo.TaskID
                                ' The session's encryption object is attached only to result
                                ' replies; status-only replies carry none.
                                DexaRESP.CryptionObj = _CryptObj
                            ElseIf Not .TaskInfo.TaskIsReady And Not .HasResponseData Or .IsInProgress Then
                                ' --- Task noch in Arbeit -> Client soll erneut pollen
                                DexaRESP.Status = 212
                                ' Reached when the task has neither finished nor produced data;
                                ' And binds tighter than Or, but every case with data was already
                                ' taken by the branch above.
                                DexaRESP.StatusMsg = KsDx2Helpers.GetDx2StatusMsg(DexaRESP.Status)
                                DexaRESP.TaskID = .TaskInfo.TaskID
                            End If
                        End With ' {TaskObj}
                    End SyncLock
                End If
                ' Daten an (bereits gesetzten Http-)Response anfügen
                SetDxRespToHttpResp(DexaRESP, Resp)
                ' --- Aufräumen (-> Wenn dieser Request fertig bearbeitet wird, oder eben ein Fehler 'aufgetreten' ist, wird die Task
                '     sofort aus der Liste entfernt)
                If (DexaRESP.Status = 219 And Resp.StatusCode = 200) Or (DexaRESP.Status = 401 Or DexaRESP.Status = 402) Then
                    ' The task is removed after the final part (219) has been serialized with HTTP
                    ' 200, so a failed send keeps it for another poll; error replies 401 and 402
                    ' also remove it. Example: 219 combined with HTTP 500 from serialization keeps
                    ' the task.
                    _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandlePOLL: Task """ & DexObj.TaskID & """ will be removed")
                    _Dx2TaskObjects.Remove(DexaRESP.TaskID)
                End If
            Catch ex As Exception
                _LastExt = ex
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandlePOLL: Execption [" & ex.GetType.Name & "] -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Resp = New KsHttpResponse
                Resp.StatusCode = 500
                Resp.StatusMsg = "Mainhandler error!"
            Finally
                If Resp.StatusMsg.Length = 0 Then Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)
                ' Keep-alive holds for every poll reply, success or error.
                Resp.KeepAlive = True
            End Try
            Return Resp
        End Function

        ''' <summary>
        ''' Accepts one block of request data. An unknown TaskID creates a task, local or remote as
        ''' IsLocalTask decides, answering 211, or 403 if AddTask refuses it; a known TaskID appends
        ''' the block with 210 unless the task can take no more. No task collection answers 503.
        ''' </summary>
        Protected Overridable Function HandleRQST(ByVal DexObj As KsDx2Request) As KsHttpResponse
            Dim Resp As New KsHttpResponse

            Try
                KsHttpHelpers.SetHttpStatus(Resp, 200)
                ' --- Requestinstance anlegen / oder vorhandenes Requestobjekt diesem Requestdata zufügen
                Dim DxRESP As New KsDx2Response
                If _Dx2TaskObjects Is Nothing Then
                    KsDx2Helpers.SetDx2Status(DxRESP, 503)
                Else
                    ' The collection lock covers ContainsTask and AddTask together so two blocks
                    ' for the same new TaskID do not both create a task; the task lock nested
                    ' inside guards the append.
                    SyncLock _Dx2TaskObjects
                        If Not _Dx2TaskObjects.ContainsTask(DexObj.TaskID) Then
                            Dim ActObj As KsDx2TaskObj = Nothing
                            If IsLocalTask(DexObj) Then
                                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleRQST: New local task """ & DexObj.TaskID & """")
                                ActObj = New KsDx2TaskObj(DexObj)
                            Else
                                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleRQST: New remote task """ & DexObj.TaskID & """")
                                Dim RemoteObj As New KsDx2TaskObjProxy(DexObj)
                                ' A remote task is a proxy that carries the caller's encryption
                                ' object along with the request.
                                RemoteObj.IsLocal = False
                                RemoteObj.TaskCallerCrypObj = _CryptObj
                                ActObj = RemoteObj
                            End If
                            If _Dx2TaskObjects.AddTask(ActObj) Then
                                KsDx2Helpers.SetDx2Status(DxRESP, 211)
                            Else
                                KsDx2Helpers.SetDx2Status(DxRESP, 403)
                            End If
                        Else
                            ' Only Item is consulted here; a Nothing result would make SyncLock
                            ' throw, and the catch would answer HTTP 500.
                            Dim TaskToHandle As KsDx2TaskObj = _Dx2TaskObjects.Item(DexObj.TaskID)
                            SyncLock TaskToHandle
                                With TaskToHandle
                                    ' Statuses for a known task, in order: 404 once it is ready or
                                    ' has complete request data, 405 while an abort is pending,
                                    ' 406 after the abort, 411 when the block's ContentDataType
                                    ' differs from the task's, otherwise 210 if Add accepts the
                                    ' block and 403 if not.
                                    If .TaskInfo.TaskIsReady Or TaskToHandle.RequestDataComplete Then
                                        ' --- Task ist initial bereits vollständig. Es kann zu keinen weiteren Request-Daten kam (nur Crash??)
                                        '     Jetzt ist es zu spät, um weitere Requestdaten hinzuzufügen. Leider hat der Client das noch nicht
                                        '     erkannt. ("Retia" neu erforderlich)
                                        KsDx2Helpers.SetDx2Status(DxRESP, 404)
                                    ElseIf .TaskInfo.AbortTask And Not .TaskInfo.TaskAborted Then
                                        ' --- Abbruch ausführen! Es ist keine weitere Requestdatenübertragung möglich. Denn diese wird nurnoch zum erzeugen von vorher
                                        '     angefragten Daten aufgerufen
                                        KsDx2Helpers.SetDx2Status(DxRESP, 405)
                                    ElseIf .TaskInfo.TaskAborted Then
                                        ' --- Abbruch ist ausgeführt -> Also später Info noch einmal senden (wenn erfahren)
                                        KsDx2Helpers.SetDx2Status(DxRESP, 406)
                                    ElseIf DexObj.ContentDataType <> TaskToHandle.RequestDataType Then
                                        KsDx2Helpers.SetDx2Status(DxRESP, 411) ' --- Inkompatible Datentypen
                                    Else
                                        If TaskToHandle.Add(DexObj) Then
                                            KsDx2Helpers.SetDx2Status(DxRESP, 210)
                                        Else
                                            KsDx2Helpers.SetDx2Status(DxRESP, 403)
                                        End If
                                    End If
                                End With ' {TaskObj}
                            End SyncLock
                        End If
                    End SyncLock
                End If

                ' Daten an (bereits gesetzten Http-)Response anfügen
                SetDxRespToHttpResp(DxRESP, Resp)

            Catch ex As Exception
                _LastExt = ex
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleRQST: Execption [" & ex.GetType.Name & "] -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Resp = New KsHttpResponse
                Resp.StatusCode = 500
                Resp.StatusMsg = "Requesthandler-Error"
            Finally
                If Resp.StatusMsg.Length = 0 Then Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)
                Resp.KeepAlive = True
            End Try
            Return Resp
        End Function

        ''' <summary>
        ''' Requests an abort. The first request on a local task sets AbortTask and answers 233 with
        ''' the serialised task info; a remote proxy also gets SendAbortRqstToServer. Repeats answer
        ''' 405 while pending and 406 once aborted. A TaskID known to ContainsTask but found neither
        ''' as item nor as proxy is only logged, and the reply is a KsDx2Response as created.
        ''' </summary>
        Protected Overridable Function HandleTSKABRT(ByVal DexObj As KsDx2TaskAbort) As KsHttpResponse
            Dim Resp As New KsHttpResponse

            Try
                Resp.StatusCode = 200
                Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)

                Dim DexaRESP As New KsDx2Response
                If _Dx2TaskObjects Is Nothing Then
                    KsDx2Helpers.SetDx2Status(DexaRESP, 400)
                ElseIf Not _Dx2TaskObjects.ContainsTask(DexObj.TaskID) Then
                    KsDx2Helpers.SetDx2Status(DexaRESP, 400)
                Else

                    Dim ProxyTask As KsDx2TaskObjProxy

                    Dim TaskToHandle As KsDx2TaskObj = _Dx2TaskObjects.Item(DexObj.TaskID)
                    If Not TaskToHandle Is Nothing Then
                        _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleTSKABRT: Abortrequest local task """ & DexObj.TaskID & """")
                        SyncLock TaskToHandle
                            With TaskToHandle
                                If Not .TaskInfo.AbortTask And Not .TaskInfo.TaskAborted Then
                                    ' --- Ist noch nicht abgebrochen -> nur jetzt sagen -> wir versuchen es
                                    DexaRESP.ContentDataType = .TaskInfo.Dx2Datatype
                                    DexaRESP.Status = 233
                                    .TaskInfo.AbortTask = True
                                    ' If the task info cannot be serialised, a KsDx2ErrorInfo with
                                    ' code 502 replaces it; if that also fails, the handler
                                    ' returns 500 at once. Returning inside SyncLock releases the
                                    ' lock, and the Finally block still sets keep-alive.
                                    If Not .TaskInfo.ToDataString(DexaRESP.ContentData) Then
                                        Dim dxZWO As New KsDx2ErrorInfo(502, KsDx2Helpers.GetDx2StatusMsg(502), "[HandleTaskState]")
                                        DexaRESP.ContentDataType = dxZWO.Dx2DataType
                                        If Not dxZWO.ToDataString(DexaRESP.ContentData) Then
                                            Resp.StatusCode = 500
                                            Resp.StatusMsg = "Serialisation of DEX-ZWO-Data FAILED!"
                                            Resp.ContentUTF8 = String.Empty
                                            Resp.ContentType = Nothing
                                            Return Resp
                                        End If
                                    End If
                                ElseIf .TaskInfo.TaskAborted Then
                                    ' --- ist schon vorbei...
                                    KsDx2Helpers.SetDx2Status(DexaRESP, 406)
                                ElseIf .TaskInfo.AbortTask Then
                                    ' --- Ist "zuverbreitung gesetzt.."
                                    KsDx2Helpers.SetDx2Status(DexaRESP, 405)
                                End If
                            End With ' {TaskObj}
                        End SyncLock
                    Else
                        ' --- Remote task
                        ProxyTask = _Dx2TaskObjects.ItemProxy(DexObj.TaskID)
                        If ProxyTask Is Nothing Then
                            _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleTSKABRT: Abortrequest task """ & DexObj.TaskID & """. Can't find task (not local or remote)")
                        Else
                            SyncLock ProxyTask
                                With ProxyTask
                                    ' AbortSentToServer is part of the test so a proxy whose abort
                                    ' already went out answers 405 instead of triggering it again.
                                    If Not .TaskInfo.AbortTask And Not .TaskInfo.TaskAborted And Not .AbortSentToServer Then
                                        ' --- Ist noch nicht abgebrochen -> nur jetzt sagen -> wir versuchen es
                                        DexaRESP.ContentDataType = .TaskInfo.Dx2Datatype
                                        DexaRESP.Status = 233
                                        .SendAbortRqstToServer = True
                                        .TaskInfo.AbortTask = True
                                        If Not .TaskInfo.ToDataString(DexaRESP.ContentData) Then
                                            Dim dxZWO As New KsDx2ErrorInfo(502, KsDx2Helpers.GetDx2StatusMsg(502), "[HandleTaskState]")
                                            DexaRESP.ContentDataType = dxZWO.Dx2DataType
                                            If Not dxZWO.ToDataString(DexaRESP.ContentData) Then
                                                Resp.StatusCode = 500
                                                Resp.StatusMsg = "Serialisation of DEX-ZWO-Data FAILED!"
                                                Resp.ContentUTF8 = String.Empty
                                                Resp.ContentType = Nothing
                                                Return Resp
                                            End If
                                        End If
                                    ElseIf .TaskInfo.TaskAborted Then
                                        ' --- ist schon vorbei...
                                        KsDx2Helpers.SetDx2Status(DexaRESP, 406)
                                    ElseIf .TaskInfo.AbortTask Or .SendAbortRqstToServer Or .AbortSentToServer Then
                                        ' --- Ist "zuverbreitung gesetzt.."
                                        KsDx2Helpers.SetDx2Status(DexaRESP, 405)
                                    End If
                                End With ' {TaskObj}
                            End SyncLock
                        End If
                    End If
                End If


                ' Daten an (bereits gesetzten Http-)Response anfügen
                SetDxRespToHttpResp(DexaRESP, Resp)

            Catch ex As Exception
                _LastExt = ex
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleTSKABRT: Execption [" & ex.GetType.Name & "] -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Resp = New KsHttpResponse
                Resp.StatusCode = 500
                Resp.StatusMsg = "Mainhandler error!"
            Finally
                If Resp.StatusMsg.Length = 0 Then Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)
                Resp.KeepAlive = True
            End Try
            Return Resp

        End Function

        ''' <summary>
        ''' Reports a task's info as DEX2 232, looking the task up as item first and then as proxy.
        ''' After a successful 232 reply for an aborted task, the task is removed, so the abort
        ''' confirmation is delivered once and later state requests get 400.
        ''' </summary>
        Protected Overridable Function HandleTSKSTATE(ByVal DexObj As KsDx2TaskStates) As KsHttpResponse
            Dim Resp As New KsHttpResponse

            Dim RequestedTask As KsDx2TaskObj = Nothing

            Try
                Resp.StatusCode = 200
                Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)

                Dim DexaRESP As New KsDx2Response
                If _Dx2TaskObjects Is Nothing Then
                    KsDx2Helpers.SetDx2Status(DexaRESP, 400)
                ElseIf Not _Dx2TaskObjects.ContainsTask(DexObj.TaskID) Then
                    KsDx2Helpers.SetDx2Status(DexaRESP, 400)
                    _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleTSKSTATE: Task """ & DexObj.TaskID & """ not found")
                Else

                    RequestedTask = _Dx2TaskObjects.Item(DexObj.TaskID)
                    ' If neither lookup finds the task, SyncLock throws and the catch answers 500.
                    If RequestedTask Is Nothing Then RequestedTask = _Dx2TaskObjects.ItemProxy(DexObj.TaskID)

                    SyncLock RequestedTask
                        With RequestedTask
                            DexaRESP.ContentDataType = .TaskInfo.Dx2Datatype
                            DexaRESP.Status = 232
                            If Not .TaskInfo.ToDataString(DexaRESP.ContentData) Then
                                Dim dxZWO As New KsDx2ErrorInfo(502, KsDx2Helpers.GetDx2StatusMsg(502), "[HandleTaskState]")
                                DexaRESP.ContentDataType = dxZWO.Dx2DataType
                                If Not dxZWO.ToDataString(DexaRESP.ContentData) Then
                                    Resp.StatusCode = 500
                                    Resp.StatusMsg = "Serialisation of DEX-ZWO-Data FAILED!"
                                    Resp.ContentUTF8 = String.Empty
                                    Resp.ContentType = Nothing
                                    Return Resp
                                End If
                            End If
                        End With ' {TaskObj}
                    End SyncLock
                End If

                ' Daten an (bereits gesetzten Http-)Response anfügen
                SetDxRespToHttpResp(DexaRESP, Resp)

                ' --- Falls Task abgebrochen kam "entfernen"
                If Not RequestedTask Is Nothing Then
                    ' Removal needs both HTTP 200 and DEX2 232, so a reply that failed
                    ' serialization keeps the task for another query; the 232 status stays even
                    ' when the 502 error info replaced the content.
                    If Resp.StatusCode = 200 And DexaRESP.Status = 232 Then
                        If RequestedTask.TaskInfo.TaskAborted Then
                            ' --- Abbruchbestästigung versandt -> kurz Ausgabe -> Aber Task entfernen
                            _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleTSKSTATE: Will remove aborted task """ & DexObj.TaskID & """")
                            _Dx2TaskObjects.Remove(RequestedTask.TaskInfo.TaskID)
                        End If
                    End If
                End If

            Catch ex As Exception
                _LastExt = ex
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleTSKSTATE: Execption [" & ex.GetType.Name & "] -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Resp = New KsHttpResponse
                Resp.StatusCode = 500
                Resp.StatusMsg = "Mainhandler error!"
            Finally
                If Resp.StatusMsg.Length = 0 Then Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)
                Resp.KeepAlive = True
            End Try
            Return Resp

        End Function

        ''' <summary>
        ''' Checks the user and decrypts a Dx2Rqst or UserCheck body. Returns 0 to let the caller
        ''' continue, otherwise a DEX2 status already serialized into Resp, or -1 after an exception
        ''' with Resp replaced by a 500. A Dx2Rqst body is decoded into DexObj with the session
        ''' encryption; a UserCheck body succeeds only when its check content equals _CryptChkStr,
        ''' and then leaves DEX2 203 in Resp.
        ''' </summary>
        Protected Overridable Function HandleCHKUSRCRYPT(ByVal Data As String, ByVal LogIn As Boolean, ByVal Work As Boolean, ByRef DexObj As KsDx2Request, ByRef Resp As KsHttpResponse) As Integer

            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Können nur Requests sein...
                If Dx2Base.ReceivedDx2Type.Equals("Dx2Rqst") Or Dx2Base.ReceivedDx2Type.Equals("UserCheck") Then
                    If Not _NetUser Is Nothing Then
                        ' --- wenn user globl beisssern - > kein "ungültiger" user
                        If String.IsNullOrEmpty(Dx2Base.UserID) Then
                            KsHttpHelpers.SetHttpStatus(Resp, 200)
                            Dim TmpResp As New KsDx2Response
                            KsDx2Helpers.SetDx2Status(TmpResp, 414)
                            SetDxRespToHttpResp(TmpResp, Resp)
                            ' --- AbbruchReturnpunkt
                            Return 414
                        End If
                        ' --- globale User -> Userlist ist implemntiert -> Überprüfen obs diesen Gibt! -> 412??
                        Dim ActUser As IKsNetUser = _NetUser.GetUserClone(Dx2Base.UserID)
                        ' --- Wir prüfen erst verfügbarkeit und passend des angefordten Users! -> ernst im nächsten Schritt validieren
                        Dim ErrResp As KsDx2Response = Nothing
                        ' Lookup outcomes in order: no user 415, user not valid now 417, user
                        ' locked 416. Work picks the log: False writes a per-user entry with
                        ' LogIn, True writes a Dx2 trace line.
                        If ActUser Is Nothing Then
                            ' --- Benutzer unbekannt
                            If Not Work Then
                                _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "415 - user unknown", "")
                            Else
                                _Logger.AddUserEntryDx2("UserID """ & Dx2Base.UserID & """ unknown (workfunctions!)")
                            End If
                            KsDx2Helpers.SetDx2Status(ErrResp, 415)
                        ElseIf Not ActUser.UserValidNow() Then
                            ' --- noch kein gültiger user
                            If Not Work Then
                                _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "417 - user not valid anymore", "")
                            Else
                                _Logger.AddUserEntryDx2("UserID """ & Dx2Base.UserID & """ user not valid anymore (workfunctions!)")
                            End If
                            KsDx2Helpers.SetDx2Status(ErrResp, 417)
                        ElseIf ActUser.UserLocked Then
                            ' --- user locked-> response with error
                            If Not Work Then
                                _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "416 - user locked", "")
                            Else
                                _Logger.AddUserEntryDx2("UserID """ & Dx2Base.UserID & """ locked (workfunctions!)")
                            End If
                            KsDx2Helpers.SetDx2Status(ErrResp, 416)
                        End If
                        If Not ErrResp Is Nothing Then
                            SetDxRespToHttpResp(ErrResp, Resp)
                            ' --- AbbruchReturnpunkt
                            Return ErrResp.Status
                        End If
                        ' The encryption object is keyed by the stored password of the checked
                        ' user and replaces any object from an earlier check; the client must
                        ' encrypt with that password for decoding to succeed.
                        _CryptObj = New KsDx2StdCrypt(ActUser.UserPwd)
                    Else
                        ' --- ohne globalen User -> kein Cryption
                        _CryptObj = Nothing
                    End If
                    If Dx2Base.ReceivedDx2Type.Equals("UserCheck") Then
                        Dim UsrChk As New KsDx2UserCheck
                        UsrChk.CryptionObj = _CryptObj
                        ' A decoding failure answers 410 for a format error and 412 for failed
                        ' decryption; any other failure sets HTTP 400.
                        If Not UsrChk.AddReceivedData(Data) Then
                            Dim ErrResp As New KsDx2Response
                            If UsrChk.IsFormatErr Then
                                If Not Work Then _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "410 - formaterror", "")
                                KsDx2Helpers.SetDx2Status(ErrResp, 410)
                            ElseIf UsrChk.IsCryptFailed Then
                                If Not Work Then _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "412 - cryption-ERROR", "")
                                KsDx2Helpers.SetDx2Status(ErrResp, 412)
                            Else
                                Resp.StatusCode = 400
                            End If
                            Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)
                            SetDxRespToHttpResp(ErrResp, Resp)
                            ' --- Abbrechen (Error detected)
                            Return ErrResp.Status
                        Else
                            Dim ErrResp As New KsDx2Response
                            ' A decoded message is still refused with 419 when decryption failed,
                            ' or when it arrived unencrypted although a user list made encryption
                            ' expected; without a user list an unencrypted message passes.
                            If UsrChk.IsCryptFailed Or (Not UsrChk.IsCrypted And Not _CryptObj Is Nothing) Then
                                If Not Work Then _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "419 - cryption failed", "")
                                KsDx2Helpers.SetDx2Status(ErrResp, 419)
                                SetDxRespToHttpResp(ErrResp, Resp)
                                ' --- Abbrechen (Error detected)
                                Return ErrResp.Status
                            ElseIf UsrChk.CheckContent.Equals(_CryptChkStr) Then
                                ' Matching the string issued by HandleOPEN is the only success
                                ' case; the 203 reply is written into Resp before 0 is returned.
                                KsDx2Helpers.SetDx2Status(ErrResp, 203)
                                SetDxRespToHttpResp(ErrResp, Resp)
                                If Not Work Then _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "", "")
                                ' --- NICHTS gefunden -> alles klar.. Dann los...
                                Return 0
                            Else
                                ' Any other check content, including one from an earlier session,
                                ' answers 418.
                                If Not Work Then _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "418 - checkstring not valid", "")
                                KsDx2Helpers.SetDx2Status(ErrResp, 418)
                                SetDxRespToHttpResp(ErrResp, Resp)
                                ' --- Abbrechen (Error detected)
                                Return ErrResp.Status
                            End If
                        End If
                    Else
                        ' --- Ist "RequestPacket"
                        DexObj = New KsDx2Request(_CryptObj)

                        ' A request that fails to decode answers 410 for a format error, 412 for
                        ' failed decryption, 413 for a missing TaskID, and otherwise HTTP 400.
                        If Not DexObj.AddReceivedData(Data) Then
                            Dim ErrResp As New KsDx2Response
                            If DexObj.IsFormatErr Then
                                KsDx2Helpers.SetDx2Status(ErrResp, 410)
                            ElseIf DexObj.IsCryptFailed Then
                                KsDx2Helpers.SetDx2Status(ErrResp, 412)
                            ElseIf String.IsNullOrEmpty(DexObj.TaskID) Then
                                KsDx2Helpers.SetDx2Status(ErrResp, 413)
                            Else
                                Resp.StatusCode = 400
                            End If
                            Resp.StatusMsg = KsHttpHelpers.GetHttpStatusMsg(Resp.StatusCode)
                            SetDxRespToHttpResp(ErrResp, Resp)
                            ' --- Abbrechen (Error detected)
                            Return ErrResp.Status
                        Else
                            ' The same 419 rule as for UserCheck applies to request packets.
                            If DexObj.IsCryptFailed Or (Not DexObj.IsCrypted And Not _CryptObj Is Nothing) Then
                                Dim ErrResp As New KsDx2Response
                                KsDx2Helpers.SetDx2Status(ErrResp, 419)
                                SetDxRespToHttpResp(ErrResp, Resp)
                                ' --- Abbrechen (Error detected)
                                Return ErrResp.Status
                            Else
                                ' Success is written to the per-user log only when Work is False.
                                If Not Work Then _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "", "")
                                ' --- Weiter verarbeiten! Kein Error...
                                Return 0
                            End If
                        End If
                    End If
                Else
                    ' --- Fehler detected!
                    ' --- Abbrechen
                    DexObj = Nothing
                    Dim ErrResp As New KsDx2Response
                    KsDx2Helpers.SetDx2Status(ErrResp, 411)
                    SetDxRespToHttpResp(ErrResp, Resp)
                    Return ErrResp.Status
                End If
            Catch ex As Exception
                ' Any exception replaces Resp with a 500 and returns -1, a non-zero code the
                ' callers treat as failure.
                _LastExt = ex
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.HandleCHKUSRCRYPT: Execption [" & ex.GetType.Name & "] -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Resp = New KsHttpResponse
                Resp.StatusCode = 500
                Resp.StatusMsg = "UsrCheck-Error"
                Return -1
            End Try

        End Function

        ''' <summary>
        ''' Checks the sender of an open, poll, abort or state message without decrypting it and
        ''' returns a DEX2 code for the caller to wrap: 0 on success, 502 when the body cannot be
        ''' read, 410 for any other type, 414, 415, 416 or 417 from the user lookup, 500 on
        ''' exception. A user passing all lookup tests falls out of the If chain, so the Integer
        ''' default 0 is returned without a user entry.
        ''' </summary>
        Protected Overridable Function HandleUSRCHCK(ByVal Data As String, ByVal LogIn As Boolean, ByVal Work As Boolean, ByRef DxData As String) As Integer
            ' --- DxData -> Für spezielle USRCHCK die Dx2-Initdaten
            Dim CurrDx2Type As String
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                If Not Dx2Base.AddReceivedData(Data) Then
                    DxData = String.Empty
                    Return 502
                Else
                    DxData = Dx2Base.ReceivedData
                    CurrDx2Type = Dx2Base.ReceivedDx2Type
                    ' The type names are compared case-sensitively, so Dx2TasKAbort must arrive
                    ' with exactly this capitalisation, the same one the abort DecodeRequest
                    ' expects.
                    If CurrDx2Type.Equals("OpenConn") Or CurrDx2Type.Equals("Dx2DataPoll") Or CurrDx2Type.Equals("Dx2TasKAbort") Or CurrDx2Type.Equals("Dx2TaskStates") Then
                        ' Without a user list, every sender of an accepted type passes with 0.
                        If Not _NetUser Is Nothing Then
                            ' --- wenn user global beisssern - > kein "ungültiger" user
                            If String.IsNullOrEmpty(Dx2Base.UserID) Then
                                Return 414
                            End If
                            ' --- globale User -> Userlist ist implemntiert -> Überprüfen obs diesen Gibt! -> 412??
                            Dim ActUser As IKsNetUser = _NetUser.GetUserClone(Dx2Base.UserID)
                            ' --- Wir prüfen erst verfügbarkeit und passend des angefordten Users! -> ernst im nächsten Schritt validieren
                            If ActUser Is Nothing Then
                                If Not Work Then
                                    _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "415 - user unknown", "")
                                Else
                                    _Logger.AddUserEntryDx2("UserID """ & Dx2Base.UserID & """ unknown (workfunctions!)")
                                End If
                                Return 415
                            ElseIf Not ActUser.UserValidNow() Then
                                ' --- noch kein gültiger user
                                If Not Work Then
                                    _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "417 - user not valid anymore", "")
                                Else
                                    _Logger.AddUserEntryDx2("UserID """ & Dx2Base.UserID & """ user not valid anymore (workfunctions!)")
                                End If
                                Return 417
                            ElseIf ActUser.UserLocked Then
                                ' --- user locked-> response with error
                                If Not Work Then
                                    _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "416 - user locked", "")
                                Else
                                    _Logger.AddUserEntryDx2("UserID """ & Dx2Base.UserID & """ locked (workfunctions!)")
                                End If
                                Return 416
                            End If
                        Else
                            If Not Work Then _Logger.AddUserEntry(Dx2Base.UserID, LogIn, "", "")
                            Return 0
                        End If
                    Else
                        ' --- Is invalid dx2tyoe
                        DxData = String.Empty
                        Return 410
                    End If
                End If
            Catch ex As Exception
                _LastExt = ex
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.USRCHCK: Execption [" & ex.GetType.Name & "] -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Return 500
            End Try

        End Function

        ''' <summary>
        ''' In this class every request is local, so HandleRQST creates a proxy only when a derived
        ''' class overrides this.
        ''' </summary>
        Protected Overridable Function IsLocalTask(ByVal DexObj As KsDx2Request) As Boolean
            ' --- Some request-types needs remote handling, like firmware downloadservers
            '     In this base Class this is disabled -> all requests will be handles in workerthreads
            Return True
        End Function
#End Region

#Region " HTTP GET "
        ''' <summary>
        ''' Maps a GET to a file: slashes in the URI become backslashes and are appended to the host
        ''' directory, with one trailing backslash dropped so separators do not double. Example:
        ''' base web\, no hosts, URI /docs/a.htm gives web\docs\a.htm. A missing file answers 404
        ''' with an error page, or 500 if that page cannot be produced.
        ''' </summary>
        Private Function HttpGET(ByVal Request As KsHttpRequest) As KsHttpResponse
            Dim IndexFile As String = String.Empty
            Dim Resp As KsHttpResponse = Nothing
            Try
                Resp = New KsHttpResponse
                Resp.StatusCode = 200
                Dim UriPath As String = Request.URI
                UriPath = UriPath.Replace("/", "\")
                Dim FileName As String = String.Empty
                Dim HostDir As String = String.Empty
                ' Host names are looked up lower-cased; an unknown host falls back to _BaseDir and
                ' is logged. UseServerBaseDirectory picks HostDirectoryFormated over
                ' HostDirectory, both appended to _BaseDir.
                If _Hosts.Count = 0 Then
                    HostDir = _BaseDir
                ElseIf _Hosts.ContainsKey(Request.Host.ToLower) Then
                    Dim ActHost As KsHttpHost = _Hosts(Request.Host.ToLower)
                    If ActHost.UseServerBaseDirectory Then
                        HostDir = _BaseDir & ActHost.HostDirectoryFormated
                    Else
                        HostDir = _BaseDir & ActHost.HostDirectory
                    End If
                    IndexFile = ActHost.IndexFile
                Else
                    _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: Host not found, set to base-directory (""" & _BaseDir & """)")
                    HostDir = _BaseDir
                End If
                If HostDir.EndsWith("\") Then
                    FileName = HostDir.Substring(0, HostDir.Length - 1) & UriPath
                Else
                    FileName = HostDir & UriPath
                End If
                ' A trailing backslash means a directory; SeekIndexFile then substitutes its
                ' Index.* file if one exists.
                If FileName.EndsWith("\") Then FileName = SeekIndexFile(FileName)
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: Look for File """ & FileName & """")
                ' The echo name is tested before the host directory, so the echo works even with
                ' no directory configured.
                If IO.Path.GetFileName(FileName).ToLower.Equals(cDBGREQ.ToLower) Then
                    Resp = EchoRequest(Request, False, True)
                ElseIf HostDir.Length = 0 Then
                    ' Without a host directory no file is looked up: the answer is 404 with the
                    ' error page, or 500 if ReadErrorSite fails.
                    _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: No hostdirectory")
                    With Resp
                        .StatusCode = 404
                        If Not ReadErrorSite(Resp, Request) Then .StatusCode = 500
                    End With
                Else
                    ' Example: /page.htm.KsDebug loads page.htm and, being HTML, gets the echo
                    ' table inserted before its last closing body tag.
                    Dim IsDebugRequest As Boolean = FileName.ToLower.EndsWith(cDBGEXT.ToLower)
                    If IsDebugRequest Then
                        FileName = FileName.Substring(0, FileName.Length - cDBGEXT.Length)
                        _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: Debug-Request: """ & FileName & """")
                    End If
                    ' After cutting the suffix the path can end in a directory separator; the
                    ' host's IndexFile is then appended, which stays empty when no host entry
                    ' matched.
                    If IO.Path.GetFileName(FileName).Length = 0 Then FileName &= IndexFile
                    _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: File-Request: """ & FileName & """")
                    Dim ReqFileInfo As New IO.FileInfo(FileName)
                    If ReqFileInfo.Exists Then
                        If Not ReadUriFile(Resp, FileName) Then
                            _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: Readfile-ERROR! Filename: """ & FileName & """")
                            Resp.StatusCode = 500
                        Else
                            _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: Read file successfully! Filename: """ & FileName & """")
                            ' Only content types containing text/html receive the echo, which
                            ' GetContentTypeOfFile returns for .htm and .html; an empty result
                            ' from AddEchoToHtml restores the original page.
                            If Resp.ContentType.ToLower.IndexOf("text/html") > -1 And IsDebugRequest Then
                                Dim EchoContent As String = EchoRequest(Request, True, True).ContentUTF8
                                Dim OrgContent As String = Resp.ContentUTF8
                                Resp.ContentUTF8 = AddEchoToHtml(OrgContent, EchoContent)
                                If Resp.ContentUTF8.Length = 0 Then Resp.ContentUTF8 = OrgContent
                            End If
                        End If
                    Else
                        _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: File not exists! Filename: """ & FileName & """")
                        Resp.StatusCode = 404
                        If Not ReadErrorSite(Resp, Request) Then
                            _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: Attention! No errorsite!")
                            Resp.StatusCode = 500
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Exceptions here are only logged; _LastExt is left unchanged.
                Resp = New KsHttpResponse
                Resp.StatusCode = 500
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.HttpGET: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            Finally
                ' Assigning the function name in Finally returns Resp on every path, including the
                ' 500 built in the catch.
                HttpGET = Resp
            End Try
        End Function
#End Region

#Region " DEXHandling "
        ''' <summary>
        ''' Each DecodeRequest overload reads the message type with KsDx2BaseReceiver, creates the
        ''' matching DEX2 object only for its own type, and returns that object's AddReceivedData
        ''' result; a wrong type or an exception leaves DexObj Nothing and returns False. The
        ''' overload is chosen by the declared type of the variable the caller passes.
        ''' </summary>
        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2ConnClose) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur CLOSE sein
                If Dx2Base.ReceivedDx2Type.Equals("CloseConn") Then
                    DexObj = New KsDx2ConnClose
                    With DexObj
                        Return .AddReceivedData(Data)
                    End With
                Else
                    DexObj = Nothing
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [CLOSE]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function

        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2ConnOpen) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur OPEN sein
                If Dx2Base.ReceivedDx2Type.Equals("OpenConn") Then
                    DexObj = New KsDx2ConnOpen
                    With DexObj
                        ' The user ID is copied to _UserID even when AddReceivedData reported
                        ' failure, provided it is not empty.
                        DecodeRequest = .AddReceivedData(Data)
                        If Not String.IsNullOrEmpty(.UserID) Then _UserID = .UserID
                    End With
                Else
                    DexObj = Nothing
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [OPEN]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function

        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2DataPoll) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur POLL sein
                If Dx2Base.ReceivedDx2Type.Equals("Dx2DataPoll") Then
                    DexObj = New KsDx2DataPoll
                    With DexObj
                        Return .AddReceivedData(Data)
                    End With
                Else
                    DexObj = Nothing
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [POLL]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function

        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2IsAlive) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur ALIVE sein
                If Dx2Base.ReceivedDx2Type.Equals("Dx2Alive") Then
                    DexObj = New KsDx2IsAlive
                    With DexObj
                        ' The With block already holds the new instance, so clearing DexObj does
                        ' not stop AddReceivedData from running on it; the caller receives Nothing
                        ' either way.
                        DexObj = Nothing
                        Return .AddReceivedData(Data)
                    End With
                Else
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [ALIVE]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function

        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2Request) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur REQUEST sein
                If Dx2Base.ReceivedDx2Type.Equals("Dx2Rqst") Then
                    ' Request decoding uses the session's current encryption object, set by
                    ' HandleCHKUSRCRYPT.
                    DexObj = New KsDx2Request(_CryptObj)
                    With DexObj
                        Return .AddReceivedData(Data)
                    End With
                Else
                    DexObj = Nothing
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [REQUEST]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function

        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2Response) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur RESPONSE sein
                If Dx2Base.ReceivedDx2Type.Equals("Dx2Resp") Then
                    ' Responses are decoded with the session encryption object as well.
                    DexObj = New KsDx2Response(_CryptObj)
                    With DexObj
                        Return .AddReceivedData(Data)
                    End With
                Else
                    DexObj = Nothing
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [RESPONSE]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Expects the type name Dx2TasKAbort with this capitalisation, the same one HandleUSRCHCK
        ''' accepts.
        ''' </summary>
        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2TaskAbort) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur ABORT sein
                If Dx2Base.ReceivedDx2Type.Equals("Dx2TasKAbort") Then
                    DexObj = New KsDx2TaskAbort
                    With DexObj
                        Return .AddReceivedData(Data)
                    End With
                Else
                    DexObj = Nothing
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [ABORT]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function


        Private Function DecodeRequest(ByVal Data As String, ByRef DexObj As KsDx2TaskStates) As Boolean
            Try
                Dim Dx2Base As New KsDx2BaseReceiver
                Dx2Base.AddReceivedData(Data)
                ' --- Kann nur STATES sein
                If Dx2Base.ReceivedDx2Type.Equals("Dx2TaskStates") Then
                    DexObj = New KsDx2TaskStates
                    With DexObj
                        Return .AddReceivedData(Data)
                    End With
                Else
                    DexObj = Nothing
                    Return False
                End If
            Catch ex As Exception
                _Logger.AddTraceEntryDx2("KsHttpDex2SvrCltStdWorker.DecodeRequest [STATES]: ERROR -> [" & ex.GetType.Name & "] " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                DexObj = Nothing
                Return False
            End Try
        End Function

#End Region

#Region " Responsehandling "
        ''' <summary>
        ''' Serialises the DEX2 response into the UTF-8 body and sets the content type Dx2Resp; a
        ''' Nothing DEX2 response leaves Resp untouched. A serialization failure or exception turns
        ''' Resp into HTTP 500 with an empty body, which HandlePOLL and HandleTSKSTATE test before
        ''' removing tasks. Callers ignore the Boolean result.
        ''' </summary>
        Private Function SetDxRespToHttpResp(ByVal DxResp As KsDx2Response, ByRef Resp As KsHttpResponse) As Boolean
            Try
                If DxResp Is Nothing Then Return True
                If Resp Is Nothing Then KsHttpHelpers.SetHttpStatus(Resp, 200)
                If Not DxResp.ToSendData(Resp.ContentUTF8) Then
                    Resp.StatusCode = 500
                    Resp.StatusMsg = "Serialisation of DEX-response-data FAILED!"
                    Resp.ContentUTF8 = String.Empty
                    Resp.ContentType = String.Empty
                Else
                    Resp.ContentType = "Dx2Resp"
                End If
            Catch ex As Exception
                Resp.StatusCode = 500
                Resp.StatusMsg = "Server-ERROR while DEX-ZWO-Serialisation (response)"
                Resp.ContentUTF8 = String.Empty
                Resp.ContentType = String.Empty
            End Try

        End Function
#End Region

        ''' <summary>
        ''' Generate/returns a random string
        ''' </summary>
        ''' <returns>string</returns>
        Private Function GetCryptChkStr() As String
            ' 40 random bytes from the system cryptographic generator encode to a 56-character
            ' Base64 string ending in two padding characters, since 40 = 13 × 3 + 1 and 14 groups
            ' of 4 characters follow.
            Try
                Dim RandAry(39) As Byte
                Dim myCrypt As New System.Security.Cryptography.RNGCryptoServiceProvider
                myCrypt.GetBytes(RandAry)
                GetCryptChkStr = Convert.ToBase64String(RandAry)
            Catch ex As Exception
                GetCryptChkStr = String.Empty
            End Try
        End Function

#Region " Index.* und Errorsite laden "

        ''' <summary>
        ''' Lädt den Error-Code aus der HTML-Site "HTMLSeiten\Code_XXX.htm" Dabei wird in der NAme sTATUSCODE_XXX.htm jeweils
        ''' für XXX der Statuscode eingesetzt. Zu beachten, dass bei der Suche erst der Pfad....\HTMLSeiten\Code_XXX.htm und 
        ''' (bei nichtfinden) ...\Code_XXX.htm gesucht wird! Ist auch die zweite Version nichtvorhanden (oder enthält Fehler)
        ''' Wird ein interner Error-Code-Pseudoseite geliefert.
        ''' </summary>
        ''' <param name="Resp">Die aktuelle Response (Nur der buffer wird ersetzt. Der Inhalt wird nur als Reserve im Fehlerfall verwendet</param>
        Protected Overridable Function ReadErrorSite(ByRef Resp As KsHttpResponse, ByVal Request As KsHttpRequest) As Boolean
            ' Loads the page for the current status code, for example Code_404.htm, first from the
            ' HTMLSeiten subfolder of _MyDir and then from _MyDir itself; $$URL$$ becomes the
            ' quoted request URI and $$SVR$$ the server version. When neither file exists the
            ' result is still True and the body stays as it was; only an exception returns False
            ' and sets 500.
            Try
                Dim Result As Boolean = True
                Dim FileName As String = _MyDir & cERRSITEDIR & "Code_" & Resp.StatusCode.ToString & ".htm"
                Dim ErrPageFileInfo As New IO.FileInfo(FileName)
                If Not ErrPageFileInfo.Exists Then
                    FileName = _MyDir & "Code_" & Resp.StatusCode.ToString & ".htm"
                    ErrPageFileInfo = New IO.FileInfo(_MyDir & "Code_" & Resp.StatusCode.ToString & ".htm")
                End If
                If ErrPageFileInfo.Exists Then
                    Dim ErrPageFILE As IO.FileStream = ErrPageFileInfo.OpenRead
                    ' The buffer is sized to the file length, and the bytes are decoded as UTF-8
                    ' before the placeholders are replaced.
                    Dim ReadBufferOfErrPage(CInt(ErrPageFILE.Length) - 1) As Byte
                    ErrPageFILE.Read(ReadBufferOfErrPage, 0, ReadBufferOfErrPage.Length)
                    ErrPageFILE.Close()
                    Dim FoundErrCodeText As String = New UTF8Encoding().GetString(ReadBufferOfErrPage)
                    FoundErrCodeText = FoundErrCodeText.Replace("$$URL$$", """" & Request.URI & """")
                    FoundErrCodeText = FoundErrCodeText.Replace("$$SVR$$", _ThisServer)
                    Resp.ContentUTF8 = FoundErrCodeText
                    Resp.ContentType = "text/html; charset=utf8"
                End If
                Return Result
            Catch ex As Exception
                ReadErrorSite = False
                Resp.StatusCode = 500
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.ReadErrorSite: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            End Try
        End Function

        ''' <summary>
        ''' Read ab <paramref name="FileName"/> and sets the (binary) content in the Responseparam. <paramref name="Resp"/>
        ''' </summary>
        ''' <param name="Resp">ByRef. Responsparameter. On error set to errorstate</param>
        ''' <param name="FileName">Filename of requested file</param>
        ''' <returns>TRUE=OK, False=Failure. On failure the caller (this function called) has to create error response.</returns>
        ''' <remarks>
        ''' This method sets only the file to the content buffer and set the content type.
        ''' </remarks>
        Protected Overridable Function ReadUriFile(ByRef Resp As KsHttpResponse, ByVal FileName As String) As Boolean
            ' Copies the file in 1 MB chunks into memory and stores it as binary content with its
            ' length and content type. LastAction names the step in progress, so an exception log
            ' says where it failed; a missing file returns False without touching Resp.
            Dim LastAction As String = String.Empty
            Try
                ReadUriFile = True
                LastAction = "InitFileInfo"
                Dim ContFileInfo As New IO.FileInfo(FileName)
                If ContFileInfo.Exists Then
                    LastAction = "InitFileStream"
                    Dim ContFileStream As IO.FileStream = ContFileInfo.OpenRead
                    LastAction = "InitFileBuffer"
                    Dim FileData As New IO.MemoryStream
                    Dim Buffer(1024 * 1024 - 1) As Byte ' Read 1MB (buffer) at once
                    Dim ReadCount As Integer = 0
                    LastAction = "ReadFile"
                    Do
                        ReadCount = ContFileStream.Read(Buffer, 0, Buffer.Length)
                        FileData.Write(Buffer, 0, ReadCount)
                    Loop While ReadCount >= Buffer.Length
                    LastAction = "CloseFileStream"
                    ContFileStream.Close()
                    LastAction = "SetBufferToResponse"
                    Resp.ContentBinary = FileData.ToArray
                    Resp.ContentLength = CInt(FileData.Length)
                    LastAction = "SetContentType"
                    Resp.ContentType = GetContentTypeOfFile(FileName)
                Else
                    Return False
                End If
            Catch ex As Exception
                If String.IsNullOrEmpty(LastAction) Then
                    _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.ReadUriFile: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Else
                    _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.ReadUriFile: Internal exception on """ & LastAction & """ -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                End If
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Generates the content string for the content type on a file.
        ''' The basefunction is equivalent to the DEX-standard. An user
        ''' of this can overload this function to implement its own content types.
        ''' </summary>
        ''' <param name="FileName">Name (and path) of the file</param>
        ''' <returns>string for content type field</returns>
        Protected Overridable Function GetContentTypeOfFile(ByVal FileName As String) As String
            ' Maps the lower-cased extension to a MIME type; an unknown or missing extension
            ' yields an empty string. The HTML entry carries the text/html prefix that HttpGET
            ' tests before adding a debug echo.
            Dim Extension As String

            Try
                Extension = IO.Path.GetExtension(FileName)
                Select Case Extension.ToLower
                    Case ".htm", ".html"
                        Return "text/html; charset=utf-8"
                    Case ".zip"
                        Return "application/zip"
                    Case ".xml"
                        Return "application/xml"
                        ' --- Audio Types
                    Case ".mid", ".midi", ".kar"
                        Return "audio/midi"
                    Case ".mpga", ".mp2", ".mp3"
                        Return "audio/mpeg"
                    Case ".wav"
                        Return "audio/x-wav"
                        ' --- Bildtypen..
                    Case ".bmp"
                        Return "image/bmp"
                    Case ".gif"
                        Return "image/gif"
                    Case ".jpg", ".jpeg", ".jpe"
                        Return "image/jpeg"
                    Case ".png"
                        Return "image/png"
                    Case ".tif", ".tiff"
                        Return "image/tiff"
                        ' --- Office Documents
                    Case ".doc"
                        Return "application/msword"
                    Case ".pdf"
                        Return "application/pdf"
                    Case ".ai", ".eps", ".ps"
                        Return "application/postscript"
                    Case ".rtf"
                        Return "application/rtf"
                    Case ".xls"
                        Return "application/vnd.ms-excel"
                    Case ".ppt"
                        Return "application/vnd.ms-powerpoint"
                    Case ".asc", ".ini", ".txt"
                        Return "text/plain"
                        ' --- Videofall.....
                    Case ".avi"
                        Return "video/x-msvideo"
                    Case ".mov", ".qt"
                        Return "video/quicktime"
                    Case ".mpeg", ".mpg", ".mpe"
                        Return "video/mpeg"
                    Case ".wmv"
                        Return "video/x-ms-wmv"
                    Case ".flv"
                        Return "video/x-flv"
                    Case Else
                        Return String.Empty
                End Select
            Catch ex As Exception
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.GetContentTypeOfFile: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Return String.Empty
            End Try
        End Function


        ''' <summary>
        ''' Builds an HTML table of the request line and headers. OnlyContent leaves out doctype,
        ''' head and body tags so the result can be inserted into an existing page, as HttpGET does;
        ''' WithData adds the transmitted data. On an exception the response is an empty 500.
        ''' </summary>
        Protected Function EchoRequest(ByVal Request As KsHttpRequest, ByVal OnlyContent As Boolean, ByVal WithData As Boolean) As KsHttpResponse
            Dim Resp As KsHttpResponse = Nothing
            Try
                Dim RespStr As New Text.StringBuilder
                If Not OnlyContent Then
                    RespStr.AppendLine("<!DOCTYPE html PUBLIC ""-//W3C//DTD XHTML 1.1//EN"" ""http://www.w3.org/TR/xhtml11/DTD/xhtml11.dtd"">")
                    RespStr.AppendLine("<html xmlns=""http://www.w3.org/1999/xhtml"" >")
                    RespStr.AppendLine("<head>" & vbCrLf & "<title>RequestEchoSite</title>" & vbCrLf & "</head>")
                    RespStr.AppendLine("<body>")
                End If
                RespStr.AppendLine("<h1 style=""text-align: center"">Request-Echo</h1>")
                RespStr.AppendLine("<p>Folgende Anfrage wurde entgegen genommen:</p><p>&nbsp;</p>")
                RespStr.AppendLine("<p>")

                RespStr.AppendLine("<style type=""text/css"">.KsReqStyle1{width: 300px;text-align: right;}.KsReqStyle2{text-align: left;}</style>")
                RespStr.AppendLine("<table style=""width:100%;"">")
                RespStr.AppendLine(GetReqEchoTblRow("Remote Endpoint", Request.RemoteEP))
                RespStr.AppendLine(GetReqEchoTblRow("Methode", Request.Method.ToString))
                RespStr.AppendLine(GetReqEchoTblRow("URL", Request.URI))
                RespStr.AppendLine(GetReqEchoTblRow("Prot.Vers.", Request.Protocol))
                Dim ActHdr As KsHttpHeaderFields = CType(-1, KsHttpHeaderFields)
                ' Each integer from 0 to 200 is converted to a header field and gives a row only
                ' when the request has a name and a non-empty value for it, so the range must
                ' cover every KsHttpHeaderFields value for all of them to appear.
                For Pos As Integer = 0 To 200
                    Try
                        ActHdr = CType(Pos, KsHttpHeaderFields)
                    Catch ex As Exception
                        ActHdr = CType(-1, KsHttpHeaderFields)
                    End Try
                    If Not CInt(ActHdr) = -1 Then
                        If Request.GetHeaderName(ActHdr).Length > 0 And Request.Headers(ActHdr).Length > 0 Then
                            RespStr.AppendLine(GetReqEchoTblRow(Request.GetHeaderName(ActHdr), Request.Headers(ActHdr)))
                        End If
                    End If
                Next
                RespStr.AppendLine("</table>")
                RespStr.AppendLine("</p>")

                ' The body is shown in its Base64 form, so binary content stays printable inside
                ' the page.
                If WithData Then
                    RespStr.AppendLine("<p><h1 style=""text-align: left"">&Uuml;bermittelte Daten:</h1></p>")
                    If Request.InternalContentBase64.Length = 0 Then
                        RespStr.AppendLine("<p>Es wurden keine Daten &uuml;bermittelt</p>")
                    Else
                        RespStr.AppendLine("<p>" & Request.InternalContentBase64 & "</p>")
                    End If
                End If

                If Not OnlyContent Then
                    RespStr.AppendLine("</body>")
                End If


                Resp = New KsHttpResponse
                With Resp
                    .StatusCode = 200
                    .ContentType = "text/html; charset=utf8"
                    .ContentUTF8 = RespStr.ToString
                End With
            Catch ex As Exception
                Resp = New KsHttpResponse
                With Resp
                    .StatusCode = 500
                End With
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.EchoRequest: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            Finally
                EchoRequest = Resp
            End Try
        End Function

        ''' <summary>
        ''' Blank names and values are shown as ./. and a name gains a colon and a non-breaking
        ''' space; on an exception the row shows the exception message instead.
        ''' </summary>
        Private Function GetReqEchoTblRow(ByVal Name As String, ByVal Value As String) As String
            Try
                If (String.Empty & Name).Trim.Length = 0 Then Name = "./." Else Name = Name.Trim & ":&nbsp;"
                If (String.Empty & Value).Trim.Length = 0 Then Value = "./." Else Value = Value.Trim
                Return "<tr><td class=""KsReqStyle1"">" & Name & "</td><td class=""KsReqStyle2""><b>" & Value & "</b></td></tr>"
            Catch ex As Exception
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.GetReqEchoTblRow: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                Return "<tr><td class=""KsReqStyle1""><b>Exception!</b> :</td><td class=""KsReqStyle2"">" & ex.Message & "</td></tr>"
            End Try
        End Function

        ''' <summary>
        ''' Inserts the echo before the last &lt;/body&gt;, found case-insensitively. Without that
        ''' tag LastIndexOf gives -1, Insert throws, and the empty result tells HttpGET to keep the
        ''' original page.
        ''' </summary>
        Private Function AddEchoToHtml(ByVal ToAddTo As String, ByVal Echo As String) As String
            Try
                AddEchoToHtml = ToAddTo
                Dim CopyTo As Integer = ToAddTo.ToLower.LastIndexOf("</body>")
                AddEchoToHtml = AddEchoToHtml.Insert(CopyTo, Echo)
            Catch ex As Exception
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.AddEchoToHtml: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
                AddEchoToHtml = String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Resolves a directory path to its first file matching Index.*, in whatever order GetFiles
        ''' returns them, which .NET does not guarantee. When the directory does not exist or holds
        ''' no index file, the path is returned unchanged and the later file test answers 404.
        ''' </summary>
        Protected Function SeekIndexFile(ByVal FileName As String) As String
            Try
                Dim FileDir As New IO.DirectoryInfo(FileName)
                If FileDir.Exists Then
                    _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.SeekIndexFile: Directory found """ & FileDir.FullName & """")
                    Dim FoundIndexFiles() As IO.FileInfo = FileDir.GetFiles("Index.*")
                    If Not FoundIndexFiles Is Nothing Then
                        If FoundIndexFiles.Length > 0 Then
                            Return FoundIndexFiles(0).FullName
                        Else
                            _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.SeekIndexFile: No Indexfiles found!")
                            Return FileName
                        End If
                    Else
                        Return FileName ' --- No Action needed.. This will report a not found error
                    End If
                Else
                    If Not FileDir Is Nothing Then
                        _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.SeekIndexFile: Directory not existing (DirInfo) -> """ & FileDir.FullName & """")
                    Else
                        _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.SeekIndexFile: Directory not existing (filename) -> """ & FileName & """")
                    End If
                    Return FileName ' --- No Action needed.. This will report a not found error
                End If
            Catch ex As Exception
                ' On an exception the caller continues with the unchanged path.
                SeekIndexFile = FileName ' --- Set to original name -> will fail, but will give exceptionerror
                _Logger.AddTraceEntryHTTP("KsHttpDex2SvrCltStdWorker.SeekIndexFile: Internal exception! -> " & KsSvrHelpers.ExceptMsgToLineFormat(ex.Message))
            End Try

        End Function
#End Region


    End Class
End Namespace
