Imports System.IO
Imports ObleZa.Common.Server.Data
Imports ObleZa.Common.Server.Drawing
Imports ObleZa.Common.Server.Net.Base
Imports ObleZa.Common.Server.Net.Tcp
Imports ObleZa.Common.Server.Security
Imports ObleZa.Common.Server.QuavitoDbDef20.Address
Imports ObleZa.Common.Server.QuavitoDbDef20.Statistics
Imports ObleZa.Common.Server.QuavitoDbDef20.Tour
Imports ObleZa.Common.Server.QuavitoDbDef20.Tour2
Imports ObleZa.Common.Server.QuavitoDbDef20.Wiegung
Imports ObleZa.Common.Server.QuavitoDbDef20.Wiegung2
Imports ObleZa.Common.Server.QuavitoDbDef20.Fahrzeug
Imports ObleZa.Common.Server.QuavitoGesch.Daten
Imports ObleZa.Common.Server.QuavitoGesch.KassaBuch
Imports ObleZa.Common.Server.QuavitoGesch.RechnungsBuch
Imports ObleZa.Common.Server.QuavitoDbDef20.Elements.Cnst
Imports ObleZa.Common.Server.QuavitoGesch.Auftrag
Imports ObleZa.Common.Server.QuavitoDbDef20.EDIFACT
Imports ObleZa.Common.Shared

Imports Weltenor.Common.Gui
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common.Errors

Imports Weltenor.Common.Base

Imports Weltenor.Common.Security
Imports Weltenor.Common.DataAcc.GuiDefs
Imports Weltenor.Common.DataAcc.GuiInterface
Imports Weltenor.Server.Clients
Imports Weltenor.Server.Clients.ClntBase
Imports Weltenor.Common.DataAcc.MultiCompany
Imports Weltenor.Common.DataAcc.L2S
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataElements
Imports Weltenor.Common.DataAcc.DataExchange

Partial Friend Class QuavitoGateWayAccess
    Inherits QuavitoGatewayAccessBaseClass
    Implements IDisposable


#Region "      Progress related methods"

    ''' <summary>
    ''' Sends a command to the server which commits that data will be packaged and automatically
    ''' shipped by the server in seperated packets.
    ''' </summary>
    ''' <param name="Command">Has to be a long running task which initiates a progress info handler
    '''  on the server. Methods are normally working with progress info which begin with prefix 'Progr/x.x/'</param>
    ''' <param name="Params">Parameters which have to be passed to the server and which are necessary
    ''' to successfully execute the command</param>
    ''' <param name="MsgTitle">Title for the progress window which will be displayed during data transfer. When the Titl
    ''' is empty then no progress window will be displayed, but the entire job will be executed.</param>
    ''' <param name="TaskID">Holds the task ID when the method call is successful</param>
    ''' <returns>Returns true when the command was succesfully executed and the result was received</returns>
    ''' <remarks>The command is creates a progress task on the server which works in the background and in the meanwhile
    ''' the data will be requested from the progress task object. If the commmand does not refer to a progress task
    ''' on the server, the final result will cause a data decode error!</remarks>
    Private Function SendProgressRequest(ByVal Command As String, ByVal Params As QuavitoParameters, ByVal MsgTitle As String, ByRef TaskID As String) As Boolean

        Dim MainForm As System.Windows.Forms.Control = Nothing
        Dim FrmPrg As frmPrgrInfo = Nothing
        Dim PrgMsg As QuavitoPrgMsg
        Dim TaskFinished, TaskAborted, ShowPrgFrmm As Boolean
        Dim TimeSCount As Integer
        Dim t1 As Date
        Dim RsltPrg As QuavitoProgressInfo
        Dim ErrMsg As String

        Try
            TaskID = String.Empty
            FrmPrg = New frmPrgrInfo()
            FrmPrg.GtwAcc = Me
            FrmPrg.ShowInTaskbar = False

            ' An empty or null title leaves the title and label unset; the form is still
            ' created below, but it is not shown.
            ShowPrgFrmm = Not String.IsNullOrEmpty(MsgTitle)
            If ShowPrgFrmm Then
                FrmPrg.quavitoFormTitle.Text = MsgTitle
                FrmPrg.lblMsg.Text = "Starte Abfrage..."
            End If

            FrmPrg.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            FrmPrg.QuavitoParentForm = _OwnerForm

            'When loading data using the XtraGrid the the owner control will be inside a subcontrol with
            'that the owner form ist container. Therefore the owner control will be delivered
            'and the main ancestor control (the major parent form) will be searched
            MainForm = pvtGetMainForm(Me._OwnerControl)
            FrmPrg.QuavitoParentControl = MainForm

            If ShowPrgFrmm Then
                FrmPrg.Show()
                FrmPrg.BringToFront()
                FrmPrg.Refresh()
            End If

            If (prtDataConn.SendCommand(Command, Params)) Then
                ' Result types are compared case-insensitively here and in all methods below.
                If (prtDataConn.ResultDataType.ToLower.Equals("PrgssMsg".ToLower)) Then
                    ' Result data arrives as Base64 of UTF-8 text.
                    PrgMsg = New QuavitoPrgMsg(New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                    ' Nbr 1 marks a started task, and its Msg carries the task ID. With any
                    ' other number, or any other result type, the function runs to its end
                    ' without a Return and yields False.
                    If (PrgMsg.Nbr = 1) Then
                        TaskID = PrgMsg.Msg
                        RsltPrg = Nothing
                        TaskFinished = False
                        TaskAborted = False
                        t1 = Now()
                        ' The server is polled every 2000 ms. Meanwhile the inner loop sleeps
                        ' in 50 ms steps and pumps messages so the progress form stays
                        ' responsive.
                        TimeSCount = 2000

                        'Warten, bis die Daten fertig sind ...
                        Do
                            ' The wait start is reset on every pass, so each poll waits the
                            ' full interval from here.
                            t1 = Now()

                            'so lange warten wie in TimeSCount angegeben
                            Do
                                Threading.Thread.Sleep(50)
                                System.Windows.Forms.Application.DoEvents()
                            Loop While Now.Subtract(t1).TotalMilliseconds < TimeSCount

                            'nachsehen, ob Fehler bei Abfrage Status auftrat
                            If (Not (PrgrssPollTask(TaskID, RsltPrg, TaskAborted))) Then
                                '* ... das Warten wird abgebrochen und unten ein false zurückgegeben
                                Exit Do
                            End If

                            'prüfen, ob die Daten fertig sind
                            If Not (RsltPrg Is Nothing) Then
                                ' TaskFinished only changes when a poll delivered progress
                                ' info. A reconnect returns True without info, so polling
                                ' simply goes on.
                                TaskFinished = RsltPrg.IsReady
                            End If
                            If (TaskFinished Or TaskAborted) Then
                                'Abbruch, wenn jetzt keine Daten vorhanden sind (Fertig oder abgebrochen)
                                Exit Do
                            End If
                        Loop

                        'wenn vom Benutzer abgebrochen
                        If TaskAborted Then
                            'then delete task on server
                            prtDataConn.SendCommand("Progr/1.0/Delete", Nothing, TaskID)
                        End If

                        'Beim Fehler abbrechen
                        If TaskFinished Then
                            ' RsltPrg cannot be Nothing here, because TaskFinished is only set
                            ' True from it.
                            If (Not (RsltPrg.TaskHasError)) Then

                                FrmPrg.lblMsg.Text = "Datendownload..."
                                FrmPrg.lblMsg.Refresh()
                                ' The download result is returned directly. The progress form
                                ' is still closed in Finally.
                                Return PrgrssReadData(TaskID)
                            End If
                        End If
                    End If

                End If

            Else
                ErrMsg = "Die Abfrage konnte nicht ausgeführt werden"
                ' Select Case True picks the first true case: the owner control is preferred,
                ' then the owner form, then a hint without an owner.
                Select Case True
                    Case Not (Me._OwnerControl Is Nothing)
                        QuavitoMsgBox.ShowHint(Me._OwnerControl, ErrMsg, "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.Err)
                    Case Not (Me._OwnerForm Is Nothing)
                        QuavitoMsgBox.ShowHint(Me._OwnerForm, ErrMsg, "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.Err)
                    Case Else
                        QuavitoMsgBox.ShowHint(ErrMsg, "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.Err)
                End Select
            End If

        Catch ex As Exception
            ' The exception is kept in prtLastExcept and prtResult is cleared before returning
            ' False.
            prtLastExcept = ex
            prtResult = Nothing
            Return False

        Finally
            If Not (FrmPrg Is Nothing) Then
                ' Close and Dispose are guarded separately, so a failing Close does not skip
                ' Dispose.
                Try
                    FrmPrg.Close()
                Catch ex As Exception
                End Try
                Try
                    FrmPrg.Dispose()
                Catch ex As Exception
                End Try
                FrmPrg = Nothing
            End If

            ' After the progress form is gone, the owner and main form are repainted, and
            ' pending paint messages are processed in between.
            Try
                If Not (Me._OwnerControl Is Nothing) Then
                    Me._OwnerControl.Refresh()
                End If
                System.Windows.Forms.Application.DoEvents()

                If Not (MainForm Is Nothing) Then
                    MainForm.Refresh()
                End If
                System.Windows.Forms.Application.DoEvents()
            Catch ex As Exception
            End Try
        End Try
    End Function
    ''' <summary>
    ''' Returns the major form from the search beginning with the given control as a child of it.
    ''' </summary>
    ''' <param name="Ctrl">according control</param>
    ''' <returns>Returns the major ancestor or nothing when an error occured.</returns>
    ''' <remarks>When the innerst control is not owned by any subordinated control then the given
    ''' control will be returned.</remarks>
    Private Function pvtGetMainForm(ByVal Ctrl As System.Windows.Forms.Control) As System.Windows.Forms.Control
        Try
            ' Walks up the Parent chain and returns the topmost control. A null Ctrl throws
            ' inside the Try, and Nothing is returned.
            If (Ctrl.Parent Is Nothing) Then
                Return Ctrl
            End If

            Return pvtGetMainForm(Ctrl.Parent)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sends a progress polling request with the progress task ID to the server and waits for the result
    ''' </summary>
    ''' <param name="TaskID">Task-Id provided by the server ('Progr/1.0/Progress' command) after first progress info request</param>
    ''' <param name="TaskPrg">Receives the task progress info</param>
    ''' <returns>Return value is true only if (in all other cases false will be returned and an exception will
    ''' be stored inside the prtLastExcept class member):
    ''' The answer was received and successfully decoded
    ''' and all provided informations by the action information object seams to be comprehensible
    ''' or the connection has been reestablished.</returns>
    Private Function PrgrssPollTask(ByVal TaskID As String, ByRef TaskPrg As QuavitoProgressInfo, ByRef AbortTask As Boolean) As Boolean

        Dim PrgRes As String
        Dim PrgObj As QuavitoProgressInfo
        Dim PrgrsEvtArgs As QuavitoDataProgressEventArgs
        Dim PrgMsg As QuavitoPrgMsg

        Try
            If (prtDataConn.SendCommand("Progr/1.0/Info", Nothing, TaskID)) Then

                PrgRes = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "QuavitoProgressInfo".ToLower, QuavitoProgressInfo.sTmxDataType.ToLower
                        PrgObj = New QuavitoProgressInfo()
                        If PrgObj.FromDataString(PrgRes) Then
                            TaskPrg = PrgObj

                            'raise event
                            Try
                                PrgrsEvtArgs = New QuavitoDataProgressEventArgs(PrgObj)
                                RaiseEvent QuavitoDataProgress(Me, PrgrsEvtArgs)
                                ' Event handlers request an abort by setting Abort. AbortTask
                                ' is written only on this path.
                                AbortTask = PrgrsEvtArgs.Abort
                            Finally
                            End Try

                            Return True
                        End If
                        Return False

                    ' A plain message is decoded here, but the Select ends without a Return,
                    ' so the function yields the default False.
                    Case "PrgssMsg".ToLower
                        PrgMsg = New QuavitoPrgMsg(PrgRes)

                    Case Else
                        Return False
                End Select

            Else
                '* Warten und neu versuchen ...
                Dim ReconnPrg As QuavitoProgressInfo
                Dim HdlMsgRes As QuavitoDataProgressEventArgs
                Dim RC As Integer
                Dim ErrMsg As String

                ReconnPrg = New QuavitoProgressInfo()

                ' Each reconnect pass reports "n of 5" through the progress event. ReConnect
                ' is called on every pass, and only an abort from a handler ends the loop
                ' early.
                For RC = 1 To 5
                    ReconnPrg.CrntAction = "Neuaufbau der Datenverbindung"
                    ReconnPrg.Prg1Max = 5
                    ReconnPrg.Prg1Crt = RC
                    HdlMsgRes = New QuavitoDataProgressEventArgs(ReconnPrg)
                    RaiseEvent QuavitoDataProgress(Me, HdlMsgRes)
                    If HdlMsgRes.Abort Then
                        Exit For
                    End If

                    prtDataConn.ReConnect(False, 3)
                Next

                ' Success is judged once, after all passes. True is returned without touching
                ' TaskPrg, so the caller keeps polling with its previous info.
                If prtDataConn.ConnectionEstablished Then
                    Return True

                Else
                    ErrMsg = "Verbindung konnte nicht wieder hergestellt werden, der Vorgang wird abgebrochen." & vbNewLine & vbNewLine &
                             "Bitte melden Sie sich neu an (ggf. Programm zuvor schließen)"
                    QuavitoMsgBox.ShowHint(Me._OwnerControl, ErrMsg, "Verbindungsprobleme", ucQuavitoMsg.SymbolMode.Stop)
                    Return False
                End If
            End If

        Catch ex As Exception
            prtLastExcept = ex
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends a progress polling request with the progress task ID to the server and waits for the result
    ''' </summary>
    ''' <param name="TaskID">Task-Id provided by the server ('Progr/1.0/Progress' command) after first progress info request</param>
    ''' <returns>Returns data size when the answer was received and successfully decoded
    ''' and all provided informations by the action information object seams to be comprehensible.
    ''' A return value of -1 means that an error occured.</returns>
    Private Function PrgrssReadResSize(ByVal TaskID As String) As Integer

        Dim PrgRes As String
        Dim PrgActn As Integer
        Dim PrgMsg As QuavitoPrgMsg

        Try
            If (prtDataConn.SendCommand("Progr/1.0/GetSize", Nothing, TaskID)) Then

                PrgRes = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "PrgssMsg".ToLower
                        PrgMsg = New QuavitoPrgMsg(PrgRes)
                        PrgActn = PrgMsg.Nbr
                        ' Nbr 2 marks a size answer. Other numbers and failures return -1.
                        If (PrgActn = 2) Then
                            Return PrgMsg.RawDataSize
                        Else
                            Return -1
                        End If

                    Case Else
                        Return -1
                End Select

            Else
                Return -1
            End If

        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Sends a read-data request with the progress task ID to the server and waits for the data
    ''' </summary>
    ''' <param name="TaskID">Task-Id provided by the server ('Progr/1.0/Progress' command) after first progress info request</param>
    Private Function PrgrssReadData(ByVal TaskID As String) As Boolean

        Dim DtaStrm As MemoryStream = Nothing
        Dim BtchLen As Integer
        Dim BtchStrt As Long
        Dim BtchStep As Long
        Dim BtchLC As Long
        Dim BtchErr As Boolean
        Dim AbrtTransf As Boolean
        Dim HdlMsgRes As QuavitoDataProgressEventArgs
        Dim TmMS As Integer
        Dim RateKbPS As Integer
        Dim PrgInfo As QuavitoProgressInfo
        Dim ResInfo As QuavitoProgressResultInfoSet
        Dim NowT As Date
        Dim PrgMsg As QuavitoPrgMsg
        Dim PrgRes As String
        Dim TempDtaA As Byte()
        Dim PartTime As TimeSpan
        Dim TmEst As Integer
        Dim CmdStr As String
        Dim ResStr As String

        Try

            '* The Progress info object was overwritten ->
            '* To continue the data transport the result info set will be read again out of the server
            ResInfo = Nothing
            If (Not (PrgrssReadResDataInfos(TaskID, ResInfo))) Then
                Return False
            End If
            ' The info set supplies DataLength and NativeDataType, and both drive the download
            ' loop below. A task that is not ready yields False without requesting any data.
            If (ResInfo.TaskNotReady) Then
                Return False
            End If

            DtaStrm = New MemoryStream()

            BtchLen = ResInfo.DataLength
            BtchStrt = 0
            ' Parts are requested 30720 bytes at a time. The command string has the form
            ' "<TaskID>|<start>|<length>", e.g. "<TaskID>|0|30720" for the first part.
            BtchStep = 30 * 1024
            BtchLC = 0
            BtchErr = False
            CmdStr = TaskID & "|" & BtchStrt.ToString & "|" & BtchStep.ToString
            HdlMsgRes = Nothing
            PrgInfo = Nothing
            TmMS = 0
            NowT = Now
            TmEst = 0
            ResStr = String.Empty
            RateKbPS = 0
            AbrtTransf = False

            Do
                NowT = Now
                Application.DoEvents()

                '* Prepare continuous read command
                If prtDataConn.SendCommand("Progr/1.0/GetDataPart", Nothing, CmdStr) Then

                    '* Decode command result and read data
                    Select Case prtDataConn.ResultDataType.ToLower
                        Case "PrgssDataPartB64".ToLower

                        Case "PrgssDataPart".ToLower
                            '* Response provides a data part and hence the 'next' part will be 
                            '* exactly defined starting with the number of bytes at arriving
                            '* calculated from the time needed for the send and receive action
                            PartTime = Now.Subtract(NowT)
                            ' TotalMilliseconds is a Double and is rounded when stored in the
                            ' Integer.
                            TmMS = PartTime.TotalMilliseconds

                            '* calculate download rate
                            BtchStrt = prtDataConn.RangeTo
                            If (BtchStrt < 0) Then
                                '* End of data or error -> error information will be decoded later
                                AbrtTransf = True
                                Exit Do
                            End If

                            Try
                                ' Worked rate example: 30720 bytes in 500 ms gives (30720 /
                                ' 500) * 1000 / 1024 = 60 KB/s. When TmMS is 0 the division
                                ' gives infinity, the conversion to Integer throws, and the
                                ' catch sets the rate to 0.
                                RateKbPS = (((BtchStrt - prtDataConn.RangeFrom) / TmMS) * 1000) / 1024
                            Catch ex As Exception
                                RateKbPS = 0
                            End Try

                            Try
                                Try
                                    ' A rate of 0 makes the divisor 0 and the division throws,
                                    ' so TmEst falls back to 0. Example: 3,072,000 bytes left
                                    ' at 60 KB/s gives 3072000 \ 61440 = 50 seconds.
                                    TmEst = (BtchLen - BtchStrt) \ (RateKbPS * 1024)
                                Catch ex As Exception
                                    TmEst = 0
                                End Try

                                Dim RmnTime As TimeSpan = New TimeSpan(0, 0, TmEst)
                                ' The remaining time is shown as h:mm:ss above one hour, m:ss
                                ' above one minute, and 0:ss otherwise. For example, 3725 s
                                ' gives "(1:02:05)", 125 s gives "(2:05)" and 50 s gives
                                ' "(0:50)".
                                Select Case TmEst
                                    Case Is > 3599
                                        ResStr = "(" & RmnTime.Hours.ToString & ":" & RmnTime.Minutes.ToString("00") & ":" & RmnTime.Seconds.ToString("00") & ")"
                                    Case Is > 59
                                        ResStr = "(" & RmnTime.Minutes.ToString & ":" & RmnTime.Seconds.ToString("00") & ")"
                                    Case Else
                                        ResStr = "(0:" & TmEst.ToString("00") & ")"
                                End Select
                            Catch ex As Exception
                            End Try

                            '* get the transferred data part
                            TempDtaA = Convert.FromBase64String(prtDataConn.ResultData)

                            If (ResInfo.NativeDataType = QuavitoProgressHdlr.QuavitoPrgHdrNativeType.DBSTRMUNPACKED) Then
                                '* Daten werden entpackt und dabei wird der letzte Record abgehandelt 
                                '* (Record, der eine zu schmale Verbindung benötigt hätte)
                                AbrtTransf = Not (prtDataConn.DecodeProgressData(TempDtaA, ResInfo, (BtchStrt >= BtchLen) Or BtchErr))

                            Else
                                DtaStrm.Write(TempDtaA, 0, TempDtaA.Length)
                            End If

                            '* raise progress information for the UI
                            PrgInfo = New QuavitoProgressInfo(BtchStrt, BtchLen, RateKbPS, 200)
                            PrgInfo.CrntAction = "Datendownload..."

                            HdlMsgRes = New QuavitoDataProgressEventArgs(PrgInfo, True, ResStr)
                            RaiseEvent QuavitoDataProgress(Me, HdlMsgRes)
                            ' Either a handler abort or PrgInfo.IsToAbort ends the loop. This flag
                            ' is also what the next part's decode call sees as its last-part
                            ' signal.
                            BtchErr = (HdlMsgRes.Abort Or (PrgInfo.IsToAbort))

                            '* Prepare for the next read
                            BtchLC = BtchStrt
                            ' Only the start offset changes between requests; the part length
                            ' stays at BtchStep.
                            CmdStr = TaskID & "|" & BtchLC.ToString & "|" & BtchStep.ToString

                        ' The server sends a message instead of data on failure. The download
                        ' stops with False, and the message is decoded but not passed on.
                        Case "PrgssMsg".ToLower
                            '* Error occured. There's no result data, the text inside
                            '* the result message contains the error text.
                            PrgRes = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                            PrgMsg = New QuavitoPrgMsg(PrgRes)
                            Return False

                        ' An unknown result type, like an empty "PrgssDataPartB64" case,
                        ' leaves CmdStr and BtchStrt unchanged, so the next pass asks for the
                        ' same part again.
                        Case Else
                            '* Error: do nothing ...
                    End Select
                Else
                    '* Warten und neu versuchen ...
                    Dim ReconnPrg As QuavitoProgressInfo
                    Dim RC As Integer
                    Dim ErrMsg As String

                    ReconnPrg = New QuavitoProgressInfo()

                    For RC = 1 To 5
                        Application.DoEvents()
                        ReconnPrg.CrntAction = "Neuaufbau der Datenverbindung"
                        ReconnPrg.Prg1Max = 5
                        ReconnPrg.Prg1Crt = RC
                        HdlMsgRes = New QuavitoDataProgressEventArgs(ReconnPrg)
                        RaiseEvent QuavitoDataProgress(Me, HdlMsgRes)
                        If HdlMsgRes.Abort Then
                            '* Benutzer hat Systemabfrage mit Ja quittiert -> Task wird abgebrochen
                            BtchErr = True
                            Exit For
                        End If

                        prtDataConn.ReConnect(False, 3)
                    Next

                    '* Connection reestablished -> continue with loop begin
                    If prtDataConn.ConnectionEstablished Then
                        ' After reconnecting, the last progress info is raised again to
                        ' restore the display. CmdStr is unchanged, so the part that failed is
                        ' requested again.
                        If Not (PrgInfo Is Nothing) Then
                            HdlMsgRes = New QuavitoDataProgressEventArgs(PrgInfo)
                            RaiseEvent QuavitoDataProgress(Me, HdlMsgRes)
                        End If

                    Else
                        ErrMsg = "Verbindung konnte nicht wieder hergestellt werden, der Vorgang wird abgebrochen." & vbNewLine & vbNewLine &
                                 "Bitte melden Sie sich neu an (ggf. Programm zuvor schließen)"
                        QuavitoMsgBox.ShowHint(Me._OwnerControl, ErrMsg, "Verbindungsprobleme", ucQuavitoMsg.SymbolMode.Stop)
                        Return False
                    End If
                End If
            Loop Until (BtchStrt >= BtchLen) Or BtchErr

            If Not (BtchErr) Then

                ' Unpacked data was already decoded during the loop, so success only depends
                ' on the last decode result. Other types are decoded once from the accumulated
                ' stream.
                If (ResInfo.NativeDataType = QuavitoProgressHdlr.QuavitoPrgHdrNativeType.DBSTRMUNPACKED) Then
                    Return Not (AbrtTransf)

                ElseIf prtDataConn.DecodeProgressData(DtaStrm, ResInfo) Then
                    Return True

                Else
                    Return False
                End If

            Else
                ' Server-side cleanup runs only when the abort did not come from
                ' PrgInfo.IsToAbort. The result of deleting the task is ignored, and False is
                ' returned either way.
                If (PrgInfo Is Nothing) OrElse Not (PrgInfo.IsToAbort) Then
                    '* connection broken -> needs to be reestablished
                    prtDataConn.DeleteActualBlob()
                    If PrgrssDeleteTask(TaskID) Then
                    End If
                End If

                Return False
            End If

        Catch ex As Exception
            Return False

        Finally
            ' The stream is closed and disposed on every exit path, including early returns
            ' and exceptions.
            If Not (DtaStrm Is Nothing) Then

                Try
                    DtaStrm.Close()
                Catch ex As Exception
                End Try

                Try
                    DtaStrm.Dispose()
                Catch ex As Exception
                End Try
                DtaStrm = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Deletes the task with the given ID
    ''' </summary>
    Private Function PrgrssDeleteTask(ByVal TaskId As String) As Boolean

        Dim PrgRes As String
        Dim PrgMsg As QuavitoPrgMsg

        Try
            If (prtDataConn.SendCommand("Progr/1.0/Delete", Nothing, TaskId)) Then

                PrgRes = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "PrgssMsg".ToLower
                        PrgMsg = New QuavitoPrgMsg(PrgRes)
                        ' Only Nbr 999 confirms the deletion.
                        If Not (PrgMsg.Nbr = 999) Then
                            Return False
                        Else
                            Return True
                        End If

                    Case Else
                        Return False
                End Select

            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the progress result info set for the task with the given ID
    ''' </summary>
    ''' <param name="TaskID">Task-Id provided by the server ('Progr/1.0/Progress' command) after first progress info request</param>
    ''' <param name="ResInfo">Receives the result info set object</param>
    ''' <returns>Returns true only if the result info set object was created and error free decoded</returns>
    Private Function PrgrssReadResDataInfos(ByVal TaskID As String, ByRef ResInfo As QuavitoProgressResultInfoSet) As Boolean

        Dim PrgRes As String

        Try
            If (prtDataConn.SendCommand("Progr/1.0/GetTaskResultInfo", Nothing, TaskID)) Then

                PrgRes = New System.Text.UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                Select Case prtDataConn.ResultDataType.ToLower
                    Case "PrgssMsgMulti".ToLower
                        ResInfo = New QuavitoProgressResultInfoSet()
                        ' Only a multi-message answer is parsed into a result info set. A
                        ' single message means failure.
                        If (ResInfo.FormDataString(PrgRes)) Then
                            Return True
                        Else
                            Return False
                        End If

                    Case Else
                        ' Any other result type returns False and leaves ResInfo as it was
                        ' passed in.
                        Return False
                End Select

            Else
                Return False
            End If

        Catch ex As Exception
            ' ResInfo is reset to Nothing only on an exception.
            prtLastExcept = ex
            ResInfo = Nothing
            Return False
        End Try
    End Function
#End Region

#Region "              Helper functions"
    Private Function GenHashCode(ByRef MemStrm As MemoryStream) As String

        Try
            Dim HshRes As New KsSvrHashCodes
            ' ToArray copies the whole stream content whatever the current Position is, so the
            ' hash covers all bytes.
            HshRes.DataToHashByteA = MemStrm.ToArray
            ' The result is the SHA1 hash in Base64. A failed computation or an exception
            ' gives an empty string.
            If HshRes.ComputeSHA1 Then
                Return HshRes.HashAsBase64
            Else
                Return String.Empty
            End If

        Catch ex As Exception
            Return String.Empty
        End Try
    End Function


    ''' <summary>
    ''' Loads the text from the given file and returns it.
    ''' </summary>
    Private Function GetTextFile(ByVal FileName As String) As String
        Dim Strm As FileStream = Nothing
        Dim SR As StreamReader = Nothing
        Dim sb As System.Text.StringBuilder = Nothing
        Dim s As String

        Try
            Dim FlInf As New System.IO.FileInfo(FileName)
            ' A missing file gives an empty string, not an exception.
            If Not (FlInf.Exists) Then
                Return String.Empty
            End If

            FlInf = Nothing

            Strm = New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            SR = New StreamReader(Strm, New System.Text.UTF8Encoding)

            sb = New System.Text.StringBuilder()
            s = Nothing
            Do
                s = SR.ReadLine
                If Not (s Is Nothing) Then
                    ' AppendLine ends every line, the last one included, with
                    ' Environment.NewLine, so original line endings are normalized.
                    sb.AppendLine(s)
                End If
            Loop While Not (s Is Nothing)

        Catch ex As Exception

        Finally
            If Not (SR Is Nothing) Then
                Try
                    SR.Close()
                Catch ex As Exception
                End Try
                Try
                    SR.Dispose()
                Catch ex As Exception

                End Try
                SR = Nothing
            End If

            If Not (Strm Is Nothing) Then
                Try
                    Strm.Close()
                Catch ex As Exception
                End Try
                Try
                    Strm.Dispose()
                Catch ex As Exception
                End Try
                Strm = Nothing
            End If

            ' The result is set in Finally, so on a read error the text read so far is
            ' returned. An error before the builder exists gives an empty string.
            If (sb Is Nothing) Then
                GetTextFile = String.Empty
            Else
                GetTextFile = sb.ToString
            End If
        End Try
    End Function

    ''' <summary>
    ''' Gets the right handler object for the right data formatted within the given resultset
    ''' </summary>
    ''' <param name="RS">Residing resultset which is determined by the command request (E0001())</param>
    ''' <returns>Returns the new created and populated right handler object.
    ''' The return value contains the object or nothing when an error occured.</returns>
    Private Function pvtGetRightHandler(ByVal RS As KsDataRowSet) As QuavitoRightHandlerCompUser
        Dim RghtCmpUserDat As QuavitoRightCmpUsrItem
        Try
            Dim PrcdRghtDat As New QuavitoRightHandlerCompUser

            RghtCmpUserDat = Nothing
            ' Rows are addressed from 1 to RowCount. Rows that FromKsData rejects are skipped,
            ' an empty set gives an empty handler, and only an exception gives Nothing.
            For RC As Integer = 1 To RS.RowCount
                RghtCmpUserDat = New QuavitoRightCmpUsrItem
                If RghtCmpUserDat.FromKsData(RS.Row(RC)) Then
                    PrcdRghtDat.AddRight(RghtCmpUserDat)
                End If
            Next

            Return PrcdRghtDat

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets the user related list items  for the selection list definitions within the given resultset
    ''' </summary>
    ''' <param name="RS">Residing resultset which is determined by the command request (E0133())</param>
    ''' <returns>Returns the new created and populated selection resultset.
    ''' The return value contains the object or nothing when an error occured.</returns>
    Private Function pvtGetSelListItemsOfRS(ByVal RS As KsDataRowSet) As QuavitoSelectionItemCollection
        Dim SelListItem As QuavitoSelectionItem
        Try
            Dim SelItems As New QuavitoSelectionItemCollection

            SelListItem = Nothing
            ' Same rule as above: rows are 1-based and rejected rows are skipped. An empty set
            ' gives an empty collection, and an exception gives Nothing.
            For RC As Integer = 1 To RS.RowCount
                SelListItem = New QuavitoSelectionItem
                If SelListItem.FromKsData(RS.Row(RC)) Then
                    SelItems.Add(SelListItem)
                End If
            Next

            Return SelItems

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Gets the VAT LIST OF THE CONTROL from the given resultset
    ''' </summary>
    ''' <param name="RS">Residing resultset which is determined by the command request </param>
    ''' <returns>Returns the new created and populated resultset.
    ''' The return value contains the object or nothing when an error occured.</returns>
    Private Function pvtGetVATListOfRS(ByVal RS As KsDataRowSet) As QuavitoVatDataItemCol
        Dim VatItem As QuavitoVatDataItem
        Try
            Dim VatItems As New QuavitoVatDataItemCol

            VatItem = Nothing
            ' Same rule as above: rows are 1-based and rejected rows are skipped. An empty set
            ' gives an empty collection, and an exception gives Nothing.
            For RC As Integer = 1 To RS.RowCount
                VatItem = New QuavitoVatDataItem
                If VatItem.FromKsData(RS.Row(RC)) Then
                    VatItems.Add(VatItem)
                End If
            Next

            Return VatItems

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region

End Class
