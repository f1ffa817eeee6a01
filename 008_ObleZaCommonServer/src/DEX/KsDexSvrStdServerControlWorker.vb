' Serves administrative commands of the DEX control protocol. Each request is checked against a
' shared user dictionary, dispatched by command name to a private handler, and answered
' synchronously with a KsDexResponse. That response holds a numeric return code and, for the
' listing and read commands, a payload encrypted for the calling user. Before use, the host must
' supply the user dictionary, user admin object, settings and logger through setters, and the
' connection dictionaries and log objects through SetAdditionalObjects; a handler that finds its
' dependency unset returns an error code. Handlers catch their own exceptions into code 105 and
' leave ReturnMessage empty for HandleRequest to fill from the code.
Imports System.Text
Imports System.IO
Imports System.Globalization
Imports ObleZa.Common.Server.Http

Namespace DEX

    ''' <summary>
    ''' Worker for the control channel. Its state fields are Protected, so a derived worker can add
    ''' commands by overriding ExtendedRequestHandle and reuse the same dictionaries and loggers.
    ''' </summary>
    Public Class KsDexSvrStdServerControlWorker
        Implements IKsDexWorker

        ''' <summary>
        ''' Builds the CRLF-separated command names that dex_commandlist returns unchanged. Keep
        ''' this list in step with the inner Select in HandleRequest: a name that CheckUser accepts
        ''' but that Select does not know falls into its Case Else and gets code 400.
        ''' </summary>
        Sub New()
            Me._CommandList = "svr_LoadConfig" & vbCrLf &
                "svr_ReadConfig" & vbCrLf &
                "svr_WriteConfig" & vbCrLf &
                "svr_LogDownLoad" & vbCrLf &
                "svr_LogList" & vbCrLf &
                "svr_CloseConn" & vbCrLf &
                "svr_ListSvrClientConns" & vbCrLf &
                "svr_ListSvrControlConns" & vbCrLf &
                "svr_ListSvr" & vbCrLf &
                "svr_StartSvr" & vbCrLf &
                "svr_StopSvr" & vbCrLf &
                "svr_UsrAdd" & vbCrLf &
                "svr_UsrEdit" & vbCrLf &
                "svr_UsrList" & vbCrLf &
                "svr_UsrLock" & vbCrLf &
                "svr_UsrRemove" & vbCrLf &
                "svr_CloseHttpConn" & vbCrLf &
                "svr_LstHttpClientConns"
        End Sub

        Public Event ConnectionNotify As KsSvrWorkerEventHandler Implements IKsDexWorker.ConnectionNotify
        Public Event ServerNotify As KsSvrWorkerEventHandler Implements IKsDexWorker.ServerNotify

        ''' <summary>
        ''' False, together with MyClone returning Nothing, means the host has to share this single
        ''' instance and cannot obtain copies from it.
        ''' </summary>
        Public ReadOnly Property CanClone As Boolean Implements IKsDexWorker.CanClone
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Entry point for every request, and the order of steps matters. ExtendedRequestHandle
        ''' gets first refusal; when its ReturnCode is non-zero, its response is returned with only
        ''' the message and request ID filled in. Only a zero code lets the built-in dispatch run.
        ''' dex_echo and dex_commandlist are answered before CheckUser, so they also work for
        ''' callers missing from the user list. Every other command needs a known, unlocked user
        ''' holding a right named exactly like the command. Any exception that escapes becomes code
        ''' 105 with its message in DataUnicode.
        ''' </summary>
        Public Function HandleRequest(Request As KsDexRequest) As KsDexResponse Implements IKsDexWorker.HandleRequest
            ' Cleared on each call, so HasException and LastException describe only the most
            ' recent request.
            Me._LastExcept = Nothing
            Dim LastReqID As String
            Dim RetDexMsg As KsDexResponse = Nothing
            ' Stays Unknown until the extension hook has returned code 0, so an exception thrown
            ' inside the hook is reported without the real request ID.
            LastReqID = "Unknown"
            Try
                RetDexMsg = ExtendedRequestHandle(Request)
                ' Code 0 from the hook means the request was not handled there; that response is
                ' discarded and replaced by a fresh one.
                If (RetDexMsg.ReturnCode = 0) Then
                    LastReqID = Request.RequestID
                    RetDexMsg = New KsDexResponse
                    RetDexMsg.RequestID = LastReqID
                    Select Case Request.Command
                        Case "dex_echo"
                            ' The request's own transfer string is sent back as ISO-8859 data with
                            ' code 1 and data type ddt_req.
                            RetDexMsg.DataIso8859 = Request.ToTransferString
                            RetDexMsg.DataType = "ddt_req"
                            RetDexMsg.ReturnCode = 1
                        Case "dex_commandlist"
                            RetDexMsg.DataUnicode = Me._CommandList
                            RetDexMsg.DataType = "ddt_req"
                            RetDexMsg.ReturnCode = 1
                        Case Else
                            ' CheckUser returns 1 only for a known, unlocked user holding the
                            ' right named by the command. Any other code becomes the response
                            ' code, and no handler is called. Example: a locked user sending
                            ' svr_UsrList gets 309 even if the right is granted, because the lock
                            ' is tested first.
                            RetDexMsg.ReturnCode = CheckUser(Request.UserID, Request.Command)
                            If (RetDexMsg.ReturnCode = 1) Then
                                Select Case Request.Command

                                    Case "svr_LoadConfig"
                                        RetDexMsg = DexConfigLoad(Request)
                                    Case "svr_ReadConfig"
                                        RetDexMsg = DexConfigRead(Request)
                                    Case "svr_WriteConfig"
                                        RetDexMsg = DexConfigWrite(Request)

                                    Case "svr_LogDownLoad"
                                        RetDexMsg = DexLogDownLoad(Request)
                                    Case "svr_LogList"
                                        RetDexMsg = DexLogList(Request)

                                    Case "svr_CloseConn"
                                        RetDexMsg = DexSvrCloseConn(Request)
                                    Case "svr_ListSvrClientConns"
                                        RetDexMsg = DexSvrClntConnList(Request)
                                    Case "svr_ListSvrControlConns"
                                        RetDexMsg = DexSvrCtrlConnList(Request)

                                    Case "svr_ListSvr"
                                        RetDexMsg = DexSvrList(Request)
                                    Case "svr_StartSvr"
                                        RetDexMsg = DexSvrStart(Request)
                                    Case "svr_StopSvr"
                                        RetDexMsg = DexSvrStop(Request)

                                    Case "svr_UsrAdd"
                                        RetDexMsg = DexUserAdd(Request)
                                    Case "svr_UsrEdit"
                                        RetDexMsg = DexUserEdit(Request)
                                    Case "svr_UsrList"
                                        RetDexMsg = DexUserList(Request)
                                    Case "svr_UsrLock"
                                        RetDexMsg = DexUserLock(Request)
                                    Case "svr_UsrRemove"
                                        RetDexMsg = DexUserRem(Request)

                                    Case "svr_LstHttpClientConns"
                                        RetDexMsg = HttpListConns(Request)
                                    Case "svr_CloseHttpConn"
                                        RetDexMsg = HttpCloseConn(Request)

                                    ' Reached only when the user holds a right for a command name
                                    ' that this worker does not dispatch.
                                    Case Else
                                        RetDexMsg.ReturnCode = 400
                                End Select
                            End If
                    End Select
                End If
                ' Handlers never set ReturnMessage, so the text is derived centrally from the code
                ' here. A handler that wants a custom message only has to set it to something
                ' non-empty.
                If (RetDexMsg.ReturnMessage.Length = 0) Then
                    RetDexMsg.ReturnMessage = KsDexHelpers.GetDexStatusMsg(RetDexMsg.ReturnCode)
                End If
                ' Set unconditionally because the handlers create their responses without a
                ' request ID.
                RetDexMsg.RequestID = Request.RequestID
            Catch ex As Exception
                ' Stored for LastException, while the response carries only ex.Message, as Unicode
                ' text typed ddt_errdesc.
                Me._LastExcept = ex
                RetDexMsg = New KsDexResponse
                With RetDexMsg
                    .ReturnCode = 105
                    .ReturnMessage = KsDexHelpers.GetDexStatusMsg(.ReturnCode)
                    .RequestID = LastReqID
                    .DataType = "ddt_errdesc"
                    .DataUnicode = ex.Message
                End With
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' True only when the last HandleRequest call ended in its outer catch. Exceptions caught
        ''' inside the handlers are traced but not stored here.
        ''' </summary>
        Public ReadOnly Property HasException As Boolean Implements IKsDexWorker.HasException
            Get
                Return (Me._LastExcept IsNot Nothing)
            End Get
        End Property

        ''' <summary>
        ''' The setter ignores its value. The getter reflects _IsAsync, which stays False unless a
        ''' derived class changes that Protected field.
        ''' </summary>
        Public Property IsAsysnc As Boolean Implements IKsDexWorker.IsAsysnc
            Get
                Return Me._IsAsync
            End Get
            Set(Value As Boolean)

            End Set
        End Property

        Public ReadOnly Property LastException As Exception Implements IKsDexWorker.LastException
            Get
                Return Me._LastExcept
            End Get
        End Property

        ''' <summary>
        ''' Only a KsTcpSvrCommonLogger is accepted and handed to the _Logger wrapper. Any other
        ''' IKsDexLogger, or Nothing, fails the TypeOf test and is ignored without error, so the
        ''' wrapper keeps its previous logger.
        ''' </summary>
        Public WriteOnly Property Logger As IKsDexLogger Implements IKsDexWorker.Logger
            Set(value As IKsDexLogger)
                If (TypeOf (value) Is KsTcpSvrCommonLogger) Then
                    Me._Logger.Logger = CType(value, KsTcpSvrCommonLogger)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Always returns Nothing, matching CanClone being False.
        ''' </summary>
        Public Function MyClone() As IKsDexWorker Implements IKsDexWorker.MyClone
            Return Nothing
        End Function

        ''' <summary>
        ''' Results are never queued or kept by ID; every answer is the return value of
        ''' HandleRequest. So ResultDict, ResultQueue and the Use flags report Nothing or False, and
        ''' the task setters below discard what they receive.
        ''' </summary>
        Public ReadOnly Property ResultDict As Dictionary(Of String, KsDexResponse) Implements IKsDexWorker.ResultDict
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ResultQueue As Queue(Of KsDexResponse) Implements IKsDexWorker.ResultQueue
            Get
                Return Nothing
            End Get
        End Property

        Public Property UseResultQueue As Boolean Implements IKsDexWorker.UseResultQueue
            Get
                Return False
            End Get
            Set(Value As Boolean)

            End Set
        End Property

        Public Property UseTaskQueue As Boolean Implements IKsDexWorker.UseTaskQueue
            Get
                Return False
            End Get
            Set(Value As Boolean)

            End Set
        End Property

        Public WriteOnly Property WorkerTaskDict As Dictionary(Of String, KsDexRequest) Implements IKsDexWorker.WorkerTaskDict
            Set(value As Dictionary(Of String, KsDexRequest))

            End Set
        End Property

        Public WriteOnly Property WorkerTaskQueue As Queue(Of KsDexRequest) Implements IKsDexWorker.WorkerTaskQueue
            Set(value As Queue(Of KsDexRequest))

            End Set
        End Property

        ''' <summary>
        ''' The supplied broadcaster is not stored by this worker.
        ''' </summary>
        Public WriteOnly Property BroadCaster As IKsDexBroadCaster Implements IKsDexWorker.BroadCaster
            Set(value As IKsDexBroadCaster)

            End Set
        End Property

        ''' <summary>
        ''' Stores the caller's dictionary reference itself. That same dictionary drives CheckUser,
        ''' supplies each caller's crypto data to the handlers, and is enumerated by DexUserList
        ''' under a lock on the dictionary object.
        ''' </summary>
        Public WriteOnly Property UserList As Dictionary(Of String, IKsDexUser) Implements IKsDexWorker.UserList
            Set(value As Dictionary(Of String, IKsDexUser))
                Me._UserList = value
            End Set
        End Property

        ''' <summary>
        ''' Needed by the add, edit, lock and remove handlers; while it is unset they answer 404.
        ''' </summary>
        Public WriteOnly Property UserAdminObj As IKsDexUserAdminObject Implements IKsDexWorker.UserAdminObj
            Set(value As IKsDexUserAdminObject)
                Me._UserAdmin = value
            End Set
        End Property

        ''' <summary>
        ''' Source of the configuration file read by svr_ReadConfig and written by svr_WriteConfig;
        ''' while it is unset both answer 404.
        ''' </summary>
        Public WriteOnly Property Settings As KsSvrDexSvrConfig Implements IKsDexWorker.Settings
            Set(value As KsSvrDexSvrConfig)
                Me._Settings = value
            End Set
        End Property

        ''' <summary>
        ''' Receives shared objects that have no dedicated property, keyed by ObjID and compared
        ''' case-insensitively because both sides are lowered. Returns False for SvrChildList, which
        ''' is refused, when ObjID is Nothing, or when the cast to the expected type fails. An ID
        ''' not in the list returns True without storing anything. Example: passing a logger under
        ''' ConnMain makes CType throw InvalidCastException, and the call returns False.
        ''' </summary>
        Public Function SetAdditionalObjects(AddObj As Object, ObjID As String) As Boolean Implements IKsDexWorker.SetAdditionalObjects
            Try
                SetAdditionalObjects = True
                Select Case ObjID.ToLower
                    Case "SvrChildList".ToLower
                        SetAdditionalObjects = False
                    Case "ConnCtrl".ToLower
                        Me._SvrCtrlConnDict = CType(AddObj, Dictionary(Of String, KsDexControlChannel))
                    Case "ConnMain".ToLower
                        Me._MainConnDict = CType(AddObj, Dictionary(Of String, KsDexControlChannel))
                    Case "ConnPendCtrl".ToLower
                        Me._PendSvrBrdCst = CType(AddObj, Dictionary(Of String, KsDexBroadCast))
                    Case "ConnPendMain".ToLower
                        Me._PendMainBrdCst = CType(AddObj, Dictionary(Of String, KsDexBroadCast))
                    Case "SvrCtrlLog".ToLower
                        Me._SvrCtrlLog = CType(AddObj, IKsDexLogger)
                    Case "SvrBrdCstLog".ToLower
                        Me._SvrBrdCstLog = CType(AddObj, IKsDexLogger)
                    Case "MainLog".ToLower
                        Me._MainLog = CType(AddObj, IKsDexLogger)
                    Case "BrdCstLog".ToLower
                        Me._BrdCstLog = CType(AddObj, IKsDexLogger)
                End Select
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Extension hook for derived workers. Returning ReturnCode 0 hands the request on to the
        ''' built-in commands; any other code makes HandleRequest return this response as the
        ''' answer. The base version sets only the request ID on a new response.
        ''' </summary>
        Protected Overridable Function ExtendedRequestHandle(Request As KsDexRequest) As KsDexResponse
            Dim LastReqID As String = "Unknown"
            Dim RetDexMsg As New KsDexResponse
            LastReqID = Request.RequestID
            RetDexMsg = New KsDexResponse
            RetDexMsg.RequestID = LastReqID
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Answers every request with code 401 and no payload. svr_ListSvr, svr_StartSvr and
        ''' svr_StopSvr behave the same way.
        ''' </summary>
        Private Function DexConfigLoad(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                RetDexMsg.ReturnCode = 401
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexConfigLoad" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexConfigLoad: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Sends the whole settings file as bytes, encrypted with the calling user's password and
        ''' typed ddt_cnffile. The user is looked up in _UserList by Request.UserID, a key CheckUser
        ''' has already found there. Codes: 404 without settings, and 105 when reading or encryption
        ''' fails.
        ''' </summary>
        Private Function DexConfigRead(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            Dim ReadOK As Boolean
            RetDexMsg.ReturnCode = 1
            Try
                If (Me._Settings IsNot Nothing) Then
                    RetDexMsg.DataBinary = Me._Settings.FileHandler.ReadFileBin(ReadOK)
                    If (Not ReadOK) Then
                        ' Clears the encoded payload so a failed read sends no partial bytes.
                        RetDexMsg.RawDataB64 = String.Empty
                        RetDexMsg.ReturnCode = 105
                    Else
                        RetDexMsg.DataType = "ddt_cnffile"
                        ' EncryptData works on the response and reports success as a Boolean. The
                        ' data type is set before the call, so it remains set even when encryption
                        ' fails.
                        If (Not KsDexHelpers.EncryptData(Me._UserList(Request.UserID).UserPwd, RetDexMsg)) Then
                            RetDexMsg.ReturnCode = 105
                        End If
                    End If
                Else
                    RetDexMsg.ReturnCode = 404
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexConfigRead" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexConfigRead: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Replaces the settings file with the bytes the client sent. The checks run in this order,
        ''' and the first failure decides the code: settings present (404), DataType ddt_cnffile
        ''' (406), CheckCryptionIsOk for the caller (405), decryption with the caller's password
        ''' (105), file write (105).
        ''' </summary>
        Private Function DexConfigWrite(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (Me._Settings IsNot Nothing) Then
                    If (Request.DataType.Equals("ddt_cnffile")) Then
                        If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                            ' Decryption is attempted only after CheckCryptionIsOk accepts the
                            ' caller, so a 405 means the request was never decrypted. WriteFileBin
                            ' then writes Request.DataBinary as it stands after DecryptData has
                            ' processed the request.
                            If (KsDexHelpers.DecryptData(Me._UserList(Request.UserID).UserPwd, Request)) Then
                                If (Not Me._Settings.FileHandler.WriteFileBin(Request.DataBinary)) Then
                                    RetDexMsg.ReturnCode = 105
                                End If
                            Else
                                RetDexMsg.ReturnCode = 105
                            End If
                        Else
                            RetDexMsg.ReturnCode = 405
                        End If
                    Else
                        RetDexMsg.ReturnCode = 406
                    End If
                Else
                    RetDexMsg.ReturnCode = 404
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexConfigWrite" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexConfigWrite: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Downloads one log file. The file name arrives encrypted and is read from
        ''' Request.DataUnicode after decryption. The file must exist and appear in the same listing
        ''' DexLogList produces; otherwise the code is 407. The content goes back encrypted for the
        ''' caller and typed ddt_logfile. Codes: 405 when CheckCryptionIsOk fails, 105 when
        ''' decryption, reading or encryption fails.
        ''' </summary>
        Private Function DexLogDownLoad(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                    If (KsDexHelpers.DecryptData(Me._UserList(Request.UserID), Request)) Then
                        Dim DataFileName As String
                        DataFileName = Request.DataUnicode
                        Dim LogFile As New FileInfo(DataFileName)
                        ' Exists is tested first, so the directory scans in IsListedLogFile run
                        ' only for files that are present. Only files under the known log base
                        ' names pass the second test.
                        If (LogFile.Exists AndAlso Me.IsListedLogFile(LogFile.FullName)) Then
                            Dim ReadOK As Boolean
                            RetDexMsg.DataBinary = KsDexHelpers.ReadFileBin(DataFileName, ReadOK)
                            If (ReadOK) Then
                                If (KsDexHelpers.EncryptData(Me._UserList(Request.UserID), RetDexMsg)) Then
                                    RetDexMsg.DataType = "ddt_logfile"
                                Else
                                    RetDexMsg.ReturnCode = 105
                                End If
                            Else
                                ' Clears the encoded payload so a failed read sends no data.
                                RetDexMsg.RawDataB64 = String.Empty
                                RetDexMsg.ReturnCode = 105
                            End If
                        Else
                            RetDexMsg.ReturnCode = 407
                        End If
                    Else
                        RetDexMsg.ReturnCode = 105
                    End If
                Else
                    RetDexMsg.ReturnCode = 405
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexLogDownLoad" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexLogDownLoad: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Lists the log files of each of the four loggers that is set: main, server control,
        ''' broadcast and server broadcast. Each base name is expanded to matching files by
        ''' GetFilesOfFileBase, and the full paths are joined by |. Every logger's files are matched
        ''' against _MainLog's FileExtension. Example: trace files C:\log\t1.log and C:\log\t2.log
        ''' give C:\log\t1.log|C:\log\t2.log, and no files give an empty string. The list is
        ''' encrypted for the caller; a failed crypt check gives 405.
        ''' </summary>
        Private Function DexLogList(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                    Dim LogList As New StringBuilder
                    If (Me._MainLog IsNot Nothing) Then
                        With Me._MainLog
                            LogList.Append(Me.GetFilesOfFileBase(.TraceLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.DataLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.TraficLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.UserLogFile, Me._MainLog.FileExtension, Nothing))
                        End With
                    End If
                    If (Me._SvrCtrlLog IsNot Nothing) Then
                        With Me._SvrCtrlLog
                            LogList.Append(Me.GetFilesOfFileBase(.TraceLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.DataLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.TraficLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.UserLogFile, Me._MainLog.FileExtension, Nothing))
                        End With
                    End If
                    If (Me._BrdCstLog IsNot Nothing) Then
                        With Me._BrdCstLog
                            LogList.Append(Me.GetFilesOfFileBase(.TraceLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.DataLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.TraficLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.UserLogFile, Me._MainLog.FileExtension, Nothing))
                        End With
                    End If
                    If (Me._SvrBrdCstLog IsNot Nothing) Then
                        With Me._SvrBrdCstLog
                            LogList.Append(Me.GetFilesOfFileBase(.TraceLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.DataLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.TraficLogFile, Me._MainLog.FileExtension, Nothing))
                            LogList.Append(Me.GetFilesOfFileBase(.UserLogFile, Me._MainLog.FileExtension, Nothing))
                        End With
                    End If
                    Dim AllFiles As String = String.Empty & LogList.ToString
                    ' Each GetFilesOfFileBase result ends every path with |, so only the final
                    ' separator needs cutting off here.
                    If (AllFiles.EndsWith("|")) Then
                        AllFiles = AllFiles.Substring(0, AllFiles.Length - 1)
                    End If
                    RetDexMsg.DataUnicode = AllFiles
                    If (Not KsDexHelpers.EncryptData(Me._UserList(Request.UserID), RetDexMsg)) Then
                        RetDexMsg.ReturnCode = 105
                    End If
                Else
                    RetDexMsg.ReturnCode = 405
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexLogList" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexLogList: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Stops a connection by ID, taken from the decrypted Request.DataUnicode. The dictionaries
        ''' are searched in a fixed order: main connections, pending main broadcasts, server control
        ''' connections, pending server broadcasts. Only the first match is stopped, and an ID found
        ''' nowhere gives 206. Codes: 501 while _MainConnDict is unset, and 405 when either the
        ''' crypt check or decryption fails. The method removes nothing from the dictionaries.
        ''' </summary>
        Private Function DexSvrCloseConn(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (Me._MainConnDict IsNot Nothing) Then
                    If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                        Dim ConnIDEP As String = String.Empty
                        If (KsDexHelpers.DecryptData(Me._UserList(Request.UserID), Request)) Then
                            ' The lookup uses the connection ID exactly as the client sent it,
                            ' compared by the dictionary's own comparer.
                            If (Me._MainConnDict.ContainsKey(Request.DataUnicode)) Then
                                Me._MainConnDict(Request.DataUnicode).Stop()
                            Else
                                If (Me._PendMainBrdCst.ContainsKey(Request.DataUnicode)) Then
                                    Me._PendMainBrdCst(Request.DataUnicode).Stop()
                                Else
                                    If (Me._SvrCtrlConnDict.ContainsKey(Request.DataUnicode)) Then
                                        Me._SvrCtrlConnDict(Request.DataUnicode).Stop()
                                    Else
                                        If (Me._PendSvrBrdCst.ContainsKey(Request.DataUnicode)) Then
                                            Me._PendSvrBrdCst(Request.DataUnicode).Stop()
                                        Else
                                            RetDexMsg.ReturnCode = 206
                                        End If
                                    End If
                                End If
                            End If
                        Else
                            RetDexMsg.ReturnCode = 405
                        End If
                    Else
                        RetDexMsg.ReturnCode = 405
                    End If
                Else
                    RetDexMsg.ReturnCode = 501
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexSvrCloseConn" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexSvrCloseConn: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Lists the main server's connections: one line per control channel in _MainConnDict, then
        ''' one per pending broadcast channel. Each line is the Base64 text from GetDexConnData or
        ''' GetDexBrdCstChnData, and because Base64 contains no line breaks, AppendLine keeps one
        ''' connection per line. Returns 501 while _MainConnDict is unset and 405 when the crypt
        ''' check fails; the text is encrypted for the caller.
        ''' </summary>
        Private Function DexSvrClntConnList(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                    Dim ConnList As New StringBuilder
                    If (Me._MainConnDict IsNot Nothing) Then
                        For Each ClntConn As KsDexControlChannel In Me._MainConnDict.Values
                            ConnList.AppendLine(Me.GetDexConnData(ClntConn))
                        Next
                        If (Me._PendMainBrdCst IsNot Nothing) Then
                            For Each BrdCstCon As KsDexBroadCast In Me._PendMainBrdCst.Values
                                ConnList.AppendLine(Me.GetDexBrdCstChnData(BrdCstCon))
                            Next
                        End If
                        RetDexMsg.DataIso8859 = String.Empty & ConnList.ToString
                        If (Not KsDexHelpers.EncryptData(Me._UserList(Request.UserID), RetDexMsg)) Then
                            RetDexMsg.ReturnCode = 105
                        End If
                    Else
                        RetDexMsg.ReturnCode = 501
                    End If
                Else
                    RetDexMsg.ReturnCode = 405
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexSvrClntConnList" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexSvrClntConnList: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Works like DexSvrClntConnList but for the control-side dictionaries. A missing
        ''' dictionary is skipped instead of producing 501, so with neither set the result is an
        ''' empty encrypted list.
        ''' </summary>
        Private Function DexSvrCtrlConnList(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                    Dim ConnList As New StringBuilder
                    If (Me._SvrCtrlConnDict IsNot Nothing) Then
                        For Each ClntConn As KsDexControlChannel In Me._SvrCtrlConnDict.Values
                            ConnList.AppendLine(Me.GetDexConnData(ClntConn))
                        Next
                    End If
                    If (Me._PendSvrBrdCst IsNot Nothing) Then
                        For Each BrdCstCon As KsDexBroadCast In Me._PendSvrBrdCst.Values
                            ConnList.AppendLine(Me.GetDexBrdCstChnData(BrdCstCon))
                        Next
                    End If
                    RetDexMsg.DataIso8859 = String.Empty & ConnList.ToString
                    If (Not KsDexHelpers.EncryptData(Me._UserList(Request.UserID), RetDexMsg)) Then
                        RetDexMsg.ReturnCode = 105
                    End If
                Else
                    RetDexMsg.ReturnCode = 405
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexSvrCtrlConnList" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexSvrCtrlConnList: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        Private Function DexSvrList(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                RetDexMsg.ReturnCode = 401
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexSvrList" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexSvrList: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        Private Function DexSvrStart(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                RetDexMsg.ReturnCode = 401
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexSvrStart" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexSvrStart: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        Private Function DexSvrStop(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                RetDexMsg.ReturnCode = 401
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexSvrStop" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexSvrStop: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Creates a user from the decrypted transfer string in RawDataB64 and stores it through
        ''' EditUser. Checks run in this order: user admin present (404), DataType ddt_userdataadm
        ''' (406), crypt check (405), decryption (105), parsing by FromTransferString (101), storing
        ''' (105).
        ''' </summary>
        Private Function DexUserAdd(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (Me._UserAdmin IsNot Nothing) Then
                    If (Request.DataType.Equals("ddt_userdataadm")) Then
                        If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                            If (KsDexHelpers.DecryptData(Me._UserList(Request.UserID), Request)) Then
                                Dim TempUsr As IKsDexUser = Me._UserAdmin.CreateNewUserAdmin
                                ' The user record is parsed from RawDataB64 after decryption, into
                                ' an empty admin user created by the user admin object.
                                If (TempUsr.FromTransferString(Request.RawDataB64)) Then
                                    If (Not Me._UserAdmin.EditUser(TempUsr)) Then
                                        RetDexMsg.ReturnCode = 105
                                    End If
                                Else
                                    RetDexMsg.ReturnCode = 101
                                End If
                            Else
                                RetDexMsg.ReturnCode = 105
                            End If
                        Else
                            RetDexMsg.ReturnCode = 405
                        End If
                    Else
                        RetDexMsg.ReturnCode = 406
                    End If
                Else
                    RetDexMsg.ReturnCode = 404
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexUserAdd" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexUserAdd: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Runs the same sequence and codes as DexUserAdd: parse the transfer string into a fresh
        ''' admin user and pass it to EditUser.
        ''' </summary>
        Private Function DexUserEdit(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (Me._UserAdmin IsNot Nothing) Then
                    If (Request.DataType.Equals("ddt_userdataadm")) Then
                        If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                            If (KsDexHelpers.DecryptData(Me._UserList(Request.UserID), Request)) Then
                                Dim TempUsr As IKsDexUser = Me._UserAdmin.CreateNewUserAdmin
                                If (TempUsr.FromTransferString(Request.RawDataB64)) Then
                                    If (Not Me._UserAdmin.EditUser(TempUsr)) Then
                                        RetDexMsg.ReturnCode = 105
                                    End If
                                Else
                                    RetDexMsg.ReturnCode = 101
                                End If
                            Else
                                RetDexMsg.ReturnCode = 105
                            End If
                        Else
                            RetDexMsg.ReturnCode = 405
                        End If
                    Else
                        RetDexMsg.ReturnCode = 406
                    End If
                Else
                    RetDexMsg.ReturnCode = 404
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexUserEdit" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexUserEdit: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Lists every user as one line in the form op|locked|UserID|UserName, with the two flags
        ''' written as 1 or 0. Example: an operator with ID adm and name Admin who is not locked
        ''' yields 1|0|adm|Admin. The text is encrypted for the caller, and 405 is returned when the
        ''' crypt check fails.
        ''' </summary>
        Private Function DexUserList(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                    Dim ConnList As New StringBuilder
                    If (Me._UserList IsNot Nothing) Then
                        ' The enumeration holds the dictionary as its lock object, so it is
                        ' serialized with any other code that locks the same dictionary while
                        ' changing it.
                        SyncLock Me._UserList
                            For Each usr As IKsDexUser In Me._UserList.Values
                                If (usr.IsOp) Then
                                    ConnList.Append("1" & "|")
                                Else
                                    ConnList.Append("0" & "|")
                                End If
                                If (usr.IsLocked) Then
                                    ConnList.Append("1" & "|")
                                Else
                                    ConnList.Append("0" & "|")
                                End If
                                ConnList.AppendLine(usr.UserID & "|" & usr.UserName)
                            Next
                        End SyncLock
                    End If
                    RetDexMsg.DataUnicode = ConnList.ToString
                    If (Not KsDexHelpers.EncryptData(Me._UserList(Request.UserID), RetDexMsg)) Then
                        RetDexMsg.ReturnCode = 105
                    End If
                Else
                    RetDexMsg.ReturnCode = 405
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexUserList" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexUserList: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Changes only the lock flag. The sent record supplies the user ID and the new IsLocked
        ''' value, while the stored record from ReadSpecialUser keeps all its other fields and is
        ''' written back through EditUser. An ID with no stored user gives 407; the other codes
        ''' match DexUserAdd.
        ''' </summary>
        Private Function DexUserLock(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (Me._UserAdmin IsNot Nothing) Then
                    If (Request.DataType.Equals("ddt_userdataadm")) Then
                        If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                            If (KsDexHelpers.DecryptData(Me._UserList(Request.UserID), Request)) Then
                                Dim TempUsr As IKsDexUser = Me._UserAdmin.CreateNewUserAdmin
                                If (TempUsr.FromTransferString(Request.RawDataB64)) Then
                                    ' The lookup uses the ID from the parsed record, not the
                                    ' caller's own ID.
                                    Dim StoredUsr As IKsDexUserAdmin = Me._UserAdmin.ReadSpecialUser(TempUsr.UserID)
                                    If (StoredUsr IsNot Nothing) Then
                                        StoredUsr.IsLocked = TempUsr.IsLocked
                                        If (Not Me._UserAdmin.EditUser(CType(StoredUsr, IKsDexUser))) Then
                                            RetDexMsg.ReturnCode = 105
                                        End If
                                    Else
                                        RetDexMsg.ReturnCode = 407
                                    End If
                                Else
                                    RetDexMsg.ReturnCode = 101
                                End If
                            Else
                                RetDexMsg.ReturnCode = 105
                            End If
                        Else
                            RetDexMsg.ReturnCode = 405
                        End If
                    Else
                        RetDexMsg.ReturnCode = 406
                    End If
                Else
                    RetDexMsg.ReturnCode = 404
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexUserLock" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexUserLock: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Deletes the user whose ID is parsed from the transfer string; only UserID of the parsed
        ''' record is used. Codes match DexUserAdd, with 105 when DeleteUser reports failure.
        ''' </summary>
        Private Function DexUserRem(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            RetDexMsg.ReturnCode = 1
            Try
                If (Me._UserAdmin IsNot Nothing) Then
                    If (Request.DataType.Equals("ddt_userdataadm")) Then
                        If (KsDexHelpers.CheckCryptionIsOk(Me._UserList(Request.UserID), Request)) Then
                            If (KsDexHelpers.DecryptData(Me._UserList(Request.UserID), Request)) Then
                                Dim TempUsr As IKsDexUser = Me._UserAdmin.CreateNewUserAdmin
                                If (TempUsr.FromTransferString(Request.RawDataB64)) Then
                                    If (Not Me._UserAdmin.DeleteUser(TempUsr.UserID)) Then
                                        RetDexMsg.ReturnCode = 105
                                    End If
                                Else
                                    RetDexMsg.ReturnCode = 101
                                End If
                            Else
                                RetDexMsg.ReturnCode = 105
                            End If
                        Else
                            RetDexMsg.ReturnCode = 405
                        End If
                    Else
                        RetDexMsg.ReturnCode = 406
                    End If
                Else
                    RetDexMsg.ReturnCode = 404
                End If
            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "DexUserRem" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry("DexUserRem: " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Returns a fresh response without setting any field; HandleRequest then stamps the
        ''' request ID and derives the status text from that response's code. HttpCloseConn behaves
        ''' the same.
        ''' </summary>
        Private Function HttpListConns(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            Try

            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry(": " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        Private Function HttpCloseConn(Request As KsDexRequest) As KsDexResponse
            Dim RetDexMsg As New KsDexResponse
            Try

            Catch ex As Exception
                With RetDexMsg
                    .ReturnCode = 105
                    .DataUnicode = "" & vbCrLf & vbCrLf & ex.Message
                    .DataType = "ddt_errdesc"
                End With
                Me._Logger.AddTraceEntry(": " & ExcptMsgCondi(ex.Message))
            End Try
            Return RetDexMsg
        End Function

        ''' <summary>
        ''' Puts a multi-line exception message on one line for the trace log. Messages without a
        ''' CRLF pass through unchanged, so a bare LF alone does not trigger the conversion.
        ''' Otherwise, CRs are dropped, the text is split at LF, each piece is followed by the
        ''' &lt;LF&gt; marker, and the trailing marker is cut off. Example: a CRLF b becomes
        ''' a&lt;LF&gt;b.
        ''' </summary>
        Private Function ExcptMsgCondi(Msg As String) As String
            Dim Temp As String() = {}, Item As String
            If (Msg.Contains(vbCrLf)) Then
                Try
                    Msg = Msg.Replace(vbCr, String.Empty)
                    Temp = Msg.Split(vbLf.ToCharArray())
                    Msg = String.Empty
                    For Each Item In Temp
                        Msg = Msg & Item & NewLine
                    Next
                    ' Four is the length of the NewLine marker. A message containing CRLF splits
                    ' into at least two pieces, giving at least eight characters, so this test
                    ' always passes here.
                    If (Msg.Length > 4) Then
                        Msg = Msg.Substring(0, Msg.Length - 4)
                    End If
                Catch ex As Exception
                    Msg = "INTERNAL CONDITION-EXCEPTION!"
                End Try
            End If
            Return Msg
        End Function

        ''' <summary>
        ''' Maps a caller and a command to a status: 1 to allow, 112 when the user dictionary is
        ''' unset or empty, 301 for an unknown ID, 309 for a locked user, 403 when the user lacks
        ''' the right named FnctRight, and 105 on an exception. The lock test comes first, so a
        ''' locked user never reaches HasRight.
        ''' </summary>
        Private Function CheckUser(UserID As String, FnctRight As String) As Integer
            Try
                CheckUser = 1
                If (Me._UserList Is Nothing) Then
                    CheckUser = 112
                Else
                    If (Me._UserList.Count = 0) Then
                        CheckUser = 112
                    Else
                        If (Not Me._UserList.ContainsKey(UserID)) Then
                            CheckUser = 301
                        Else
                            Dim TempUsr As IKsDexUser = Me._UserList(UserID)
                            If (Not TempUsr.IsLocked) Then
                                If (Not TempUsr.HasRight(FnctRight)) Then
                                    CheckUser = 403
                                End If
                            Else
                                CheckUser = 309
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                CheckUser = 105
            End Try
        End Function

        ''' <summary>
        ''' Lists the files in the directory of FileBaseName whose names start with its file-name
        ''' part and end with FileExt, as full paths each followed by |. Example: base C:\log\trace
        ''' with extension .log searches C:\log for trace*.log and may return
        ''' C:\log\trace.log|C:\log\trace1.log|. Any exception, such as a missing directory or a
        ''' Nothing base name, yields an empty string. Callers pass Nothing for IsOk.
        ''' </summary>
        Private Function GetFilesOfFileBase(FileBaseName As String, FileExt As String, ByRef IsOk As Boolean) As String
            Try
                IsOk = True
                Dim FileBasePath As String = Path.GetDirectoryName(FileBaseName)
                Dim LogDrrInfo As New DirectoryInfo(FileBasePath)
                Dim WorkFilesInfo As FileInfo()
                Dim FileInfo As FileInfo
                Dim StrBuilder As New StringBuilder
                WorkFilesInfo = LogDrrInfo.GetFiles(Path.GetFileName(FileBaseName) & "*" & FileExt)
                For Each FileInfo In WorkFilesInfo
                    StrBuilder.Append(FileInfo.FullName & "|")
                Next
                Return String.Empty & StrBuilder.ToString
            Catch ex As Exception
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Decides whether a requested path is one that DexLogList would offer. It rebuilds the
        ''' listing for each logger that is set and compares full paths ignoring case, so a relative
        ''' name or a different casing of a listed file still matches. The empty entry after the
        ''' trailing | is skipped by the length test, and the scan stops at the first match.
        ''' </summary>
        Private Function IsListedLogFile(FileName As String) As Boolean
            Dim FullName As String = Path.GetFullPath(FileName)
            For Each LogObj As IKsDexLogger In New IKsDexLogger() {Me._MainLog, Me._SvrCtrlLog, Me._BrdCstLog, Me._SvrBrdCstLog}
                If (LogObj IsNot Nothing) Then
                    For Each FileBase As String In New String() {LogObj.TraceLogFile, LogObj.DataLogFile, LogObj.TraficLogFile, LogObj.UserLogFile}
                        For Each ListedFile As String In Me.GetFilesOfFileBase(FileBase, Me._MainLog.FileExtension, Nothing).Split("|"c)
                            If (ListedFile.Length > 0 AndAlso String.Equals(Path.GetFullPath(ListedFile), FullName, StringComparison.OrdinalIgnoreCase)) Then
                                Return True
                            End If
                        Next
                    Next
                End If
            Next
            Return False
        End Function

        ''' <summary>
        ''' Describes a control channel as lines of Key: value, then encodes the text as UTF-16 and
        ''' Base64 so it fits on one line of the connection list. Timestamps use the de-DE culture,
        ''' so their format does not depend on the server's culture. If the channel has a
        ''' broadcaster, its fields follow HasBrdCst: 1, reusing the same keys. Any exception gives
        ''' the Base64 of &lt;ERROR&gt; instead.
        ''' </summary>
        Private Function GetDexConnData(Conn As KsDexControlChannel) As String
            Try
                Dim LogData As New StringBuilder
                With Conn
                    LogData.AppendLine("ConnType: DexConn")
                    LogData.AppendLine("ConnID: " & .ConnID)
                    LogData.AppendLine("RemAdr: " & .AdressIP)
                    LogData.AppendLine("Connstart: " & .InitializedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("StoppedAt: " & .StoppedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("WorkDoneAt: " & .WorkDoneAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    ' Seconds are rounded to a whole number and grouped with the current culture's
                    ' separator. Example: 1234.6 seconds gives 1,235 under a culture that groups
                    ' with a comma.
                    LogData.AppendLine("LastActionSecs: " & Now.Subtract(.LastActionTime).TotalSeconds.ToString("#,##0"))
                    LogData.AppendLine("UserId: " & .UserID)
                    LogData.AppendLine("BytesRec: " & .BytesRec.ToString())
                    LogData.AppendLine("BytesSend: " & .BytesSent.ToString())
                    If (.BrokenConn) Then
                        LogData.AppendLine("BrokenConn: 1")
                    Else
                        LogData.AppendLine("BrokenConn: 0")
                    End If
                    If (.Connected) Then
                        LogData.AppendLine("Connected: 1")
                    Else
                        LogData.AppendLine("Connected: 0")
                    End If
                    If (.Broadcaster IsNot Nothing) Then
                        LogData.AppendLine("HasBrdCst: 1")
                        With .Broadcaster
                            LogData.AppendLine("ConnID: " & .ConnID)
                            LogData.AppendLine("RemAdr: " & .AdressIP)
                            LogData.AppendLine("Connstart: " & .InitializedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                            LogData.AppendLine("StoppedAt: " & .StoppedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                            LogData.AppendLine("WorkDoneAt: " & .WorkDoneAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                            LogData.AppendLine("LastActionSecs: " & Now.Subtract(.LastActionTime).TotalSeconds.ToString("#,##0"))
                            LogData.AppendLine("BytesRec: " & .BytesRec.ToString())
                            LogData.AppendLine("BytesSend: " & .BytesSent.ToString())
                            If (.BrokenConn) Then
                                LogData.AppendLine("BrokenConn: 1")
                            Else
                                LogData.AppendLine("BrokenConn: 0")
                            End If
                            If (.Connected) Then
                                LogData.AppendLine("Connected: 1")
                            Else
                                LogData.AppendLine("Connected: 0")
                            End If
                            If (.StopWork) Then
                                LogData.AppendLine("StopWork: 1")
                            Else
                                LogData.AppendLine("StopWork: 0")
                            End If
                            If (.IsCompleted) Then
                                LogData.AppendLine("IsCompleted: 1")
                            Else
                                LogData.AppendLine("IsCompleted: 0")
                            End If
                        End With
                    Else
                        LogData.AppendLine("HasBrdCst: 0")
                    End If
                End With
                Return Convert.ToBase64String(Me._UnEnc.GetBytes(LogData.ToString))
            Catch ex As Exception
                Return Convert.ToBase64String(Me._UnEnc.GetBytes("<ERROR>"))
            End Try
        End Function

        ''' <summary>
        ''' Uses the same layout as GetDexConnData for a broadcast channel waiting in a pending
        ''' dictionary. It is marked by ConnType BrdCstChnl and PendBrdCst: 1 and has no UserId
        ''' line. The text is also Base64 of UTF-16, with &lt;ERROR&gt; on exception.
        ''' </summary>
        Private Function GetDexBrdCstChnData(BrdCst As KsDexBroadCast) As String
            Try
                Dim LogData As New StringBuilder
                With BrdCst
                    LogData.AppendLine("ConnType: BrdCstChnl")
                    LogData.AppendLine("PendBrdCst: 1")
                    LogData.AppendLine("ConnID: " & .ConnID)
                    LogData.AppendLine("RemAdr: " & .AdressIP)
                    LogData.AppendLine("Connstart: " & .InitializedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("StoppedAt: " & .StoppedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("WorkDoneAt: " & .WorkDoneAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("LastActionSecs: " & Now.Subtract(.LastActionTime).TotalSeconds.ToString("#,##0"))
                    LogData.AppendLine("BytesRec: " & .BytesRec.ToString())
                    LogData.AppendLine("BytesSend: " & .BytesSent.ToString())
                    If (.BrokenConn) Then
                        LogData.AppendLine("BrokenConn: 1")
                    Else
                        LogData.AppendLine("BrokenConn: 0")
                    End If
                    If (.Connected) Then
                        LogData.AppendLine("Connected: 1")
                    Else
                        LogData.AppendLine("Connected: 0")
                    End If
                    If (.StopWork) Then
                        LogData.AppendLine("StopWork: 1")
                    Else
                        LogData.AppendLine("StopWork: 0")
                    End If
                    If (.IsCompleted) Then
                        LogData.AppendLine("IsCompleted: 1")
                    Else
                        LogData.AppendLine("IsCompleted: 0")
                    End If
                End With
                Return Convert.ToBase64String(Me._UnEnc.GetBytes(LogData.ToString))
            Catch ex As Exception
                Return Convert.ToBase64String(Me._UnEnc.GetBytes("<ERROR>"))
            End Try
        End Function

        ''' <summary>
        ''' Uses the same layout for an HTTP connection, where the remote endpoint text stands in
        ''' for ConnID and the address. The result is again Base64 of UTF-16 text.
        ''' </summary>
        Private Function GetHttpChnData(HttpConn As KsHttpConnection) As String
            Try
                Dim LogData As New StringBuilder
                With HttpConn
                    LogData.AppendLine("ConnType: HttpChnl")
                    LogData.AppendLine("RemAdr: " & .RemAdressEP)
                    LogData.AppendLine("Connstart: " & .InitializedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("StoppedAt: " & .StoppedAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("WorkDoneAt: " & .WorkDoneAt.ToString(CultureInfo.CreateSpecificCulture("de-DE")))
                    LogData.AppendLine("LastActionSecs: " & Now.Subtract(.LastActionTime).TotalSeconds.ToString("#,##0"))
                    LogData.AppendLine("BytesRec: " & .BytesRec.ToString())
                    LogData.AppendLine("BytesSend: " & .BytesSent.ToString())
                    If (.BrokenConn) Then
                        LogData.AppendLine("BrokenConn: 1")
                    Else
                        LogData.AppendLine("BrokenConn: 0")
                    End If
                    If (.Connected) Then
                        LogData.AppendLine("Connected: 1")
                    Else
                        LogData.AppendLine("Connected: 0")
                    End If
                    If (.StopWork) Then
                        LogData.AppendLine("StopWork: 1")
                    Else
                        LogData.AppendLine("StopWork: 0")
                    End If
                    If (.IsCompleted) Then
                        LogData.AppendLine("IsCompleted: 1")
                    Else
                        LogData.AppendLine("IsCompleted: 0")
                    End If
                End With
                Return Convert.ToBase64String(Me._UnEnc.GetBytes(LogData.ToString))
            Catch ex As Exception
                Return Convert.ToBase64String(Me._UnEnc.GetBytes("<ERROR>"))
            End Try
        End Function

        ''' <summary>
        ''' Marker written in place of line breaks by ExcptMsgCondi, which hard-codes its length of
        ''' four.
        ''' </summary>
        Protected Const NewLine As String = "<LF>"
        Protected _Enc As System.Text.Encoding = Encoding.GetEncoding(1252)
        ''' <summary>
        ''' UTF-16 little-endian encoding used for the connection snapshots before Base64, so
        ''' readers must decode them with the same encoding.
        ''' </summary>
        Protected _UnEnc As System.Text.Encoding = New UnicodeEncoding
        Protected _LastExcept As Exception = Nothing
        Protected _IsAsync As Boolean = False
        ''' <summary>
        ''' Trace target of every handler's catch branch; its inner logger comes from the Logger
        ''' setter.
        ''' </summary>
        Protected _Logger As New KsTcpSvrCommLogWrapper
        ''' <summary>
        ''' Log objects set through SetAdditionalObjects. Their base file names feed both DexLogList
        ''' and IsListedLogFile, which must therefore see the same four objects.
        ''' </summary>
        Protected _BrdCstLog As IKsDexLogger
        Protected _MainLog As IKsDexLogger
        Protected _SvrCtrlLog As IKsDexLogger
        Protected _SvrBrdCstLog As IKsDexLogger
        ''' <summary>
        ''' Connection and pending-broadcast dictionaries shared with the server, set through
        ''' SetAdditionalObjects under ConnPendCtrl, ConnPendMain, ConnMain and ConnCtrl. This class
        ''' reads them and calls Stop on entries, but never adds or removes entries.
        ''' </summary>
        Protected _PendSvrBrdCst As Dictionary(Of String, KsDexBroadCast)
        Protected _PendMainBrdCst As Dictionary(Of String, KsDexBroadCast)
        Protected _MainConnDict As Dictionary(Of String, KsDexControlChannel)
        Protected _SvrCtrlConnDict As Dictionary(Of String, KsDexControlChannel)
        ''' <summary>
        ''' Keyed by user ID. Handlers index it with Request.UserID directly and rely on CheckUser
        ''' having found that key.
        ''' </summary>
        Protected _UserList As Dictionary(Of String, IKsDexUser)
        Protected _UserAdmin As IKsDexUserAdminObject
        Protected _Settings As KsSvrDexSvrConfig
        ''' <summary>
        ''' Filled by the constructor and returned by dex_commandlist.
        ''' </summary>
        Protected _CommandList As String = String.Empty
    End Class

End Namespace
