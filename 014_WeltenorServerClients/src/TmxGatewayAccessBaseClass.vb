' Provides a shared base for gateway clients that send named commands through a server connection
' object and keep the outcome of the last call in protected fields. Each public command method
' raises the action event with a progress text, resets the state, sends a command with parameters
' and decodes the Base64 result data. On an exception it stores the exception and builds an error
' record with message-box data, and its Finally block raises the action event again with True.
' Error records can also come from the connection's result data when its type is "gwerror", and
' ShowMsgBox displays whichever record is present. WriteLog appends timestamped lines to a log
' file whose path comes from the connection or from LogFile.
Imports System
Imports System.Text
Imports Weltenor.Common
Imports Weltenor.Common.FktHdl
Imports System.IO

''' <summary>
''' MustInherit, so it is only used through derived classes, which reach the events through the
''' RaiseEvent_ wrappers.
''' </summary>
Public MustInherit Class TmxGatewayAccessBaseClass

    ''' <summary>Referenz auf die Daten-Klasse zur Kommunikation mit dem Tmx-Server</summary>
    Protected prtDataConn As TmxDbSvrConn = Nothing
    ''' <summary>
    ''' Set only by the Catch blocks of the command methods and cleared by ResetClass at the start
    ''' of each call.
    ''' </summary>
    Protected prtLastExcept As Exception = Nothing
    ''' <summary>Enthält nach dem Verbinden den Fehler, der dabei ev. beim Server Login aufgetreten ist</summary>
    Protected prtGtwErrMsg As TmxCommonRetCode = Nothing
    ''' <summary>Liefert das Ergebnis der letzten Abfrage zurück oder Nothing im Fehlerfall oder Wenn kein Ergebnis vorhanden ist</summary>
    Protected prtResult As Object = Nothing
    ''' <summary>
    ''' Never assigned in this class and not cleared by ResetClass, so HasInnerResult stays False
    ''' unless a derived class sets it.
    ''' </summary>
    Protected prtInnerResult As Object = Nothing
    ''' <summary>
    ''' When this is empty and there is no connection, WriteLog returns before touching the file
    ''' system.
    ''' </summary>
    Protected prtLogFile As String = String.Empty
    ''' <summary>Dieser Event wird mit verschiedenen Action-Texten ausgelöst, bevor eine Verbindung zum Server aufgebaut wird (True wird am Ende gesendet)</summary>
    Public Event TmxGtwAccAction As QuavitoGatewayAccessActionEventHandler

    ''' <summary>Wird ausgelöst, wenn es einen unerwarteten Fehler gab.</summary>
    Public Event TmxGtwDisConOnErr(ByVal Sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' DataConn may be Nothing. The log path is copied from the connection once, so a later change
    ''' to its LogFileName is not picked up here.
    ''' </summary>
    Public Sub New(ByRef DataConn As TmxDbSvrConn)
        prtDataConn = DataConn
        If Not DataConn Is Nothing Then
            If Not String.IsNullOrEmpty(prtDataConn.LogFileName) Then
                prtLogFile = prtDataConn.LogFileName
            Else
                prtLogFile = String.Empty
            End If
        Else
            prtLogFile = String.Empty
        End If
    End Sub

    '*********************************** [METHODEN] ***********************************
    ''' <summary>Setzt die Variablen zurück</summary>
    Protected Sub ResetClass()
        ' prtInnerResult is deliberately left as it is.
        prtLastExcept = Nothing
        prtGtwErrMsg = Nothing
        prtResult = Nothing
    End Sub

    ''' <summary>
    ''' In VB an event can only be raised by its declaring class, so derived classes go through
    ''' these wrappers.
    ''' </summary>
    Protected Sub RaiseEvent_Action(ByVal Sender As Object, ByVal e As TmxGatewayAccessActionEventArg)
        RaiseEvent TmxGtwAccAction(Sender, e)
    End Sub

    Protected Sub RaiseEvent_DisCon(ByVal Sender As Object, ByVal e As EventArgs)
        RaiseEvent TmxGtwDisConOnErr(Sender, e)
    End Sub

    ''' <summary>Erzeugt einer Meldungt im Log-File (Aufbereitung des Inhalts des Logs)</summary>
    ''' <param name="Text">Log-Meldung</param>
    Protected Sub WriteLog(ByVal Text As String)
        ' Declared outside the Try so the Finally block can close whatever was opened before a
        ' failure.
        Dim theStream As FileStream = Nothing
        Dim theWriter As StreamWriter = Nothing
        Try
            If String.IsNullOrEmpty(prtLogFile) Then
                If prtDataConn Is Nothing Then Exit Sub
            End If

            'Das Log-File öffnen, wenn das LogFile noch nicht vorhanden ist..
            Dim FilInfo As New FileInfo(prtLogFile)
            ' A new file is created with FileMode.Create after making sure its folder exists. An
            ' existing file is opened with Append so earlier lines are kept.
            If Not FilInfo.Exists Then
                If Not FilInfo.Directory.Exists Then FilInfo.Directory.Create()
                theStream = New FileStream(prtLogFile, FileMode.Create)
            Else
                theStream = New FileStream(prtLogFile, FileMode.Append)
            End If
            ' A UTF8Encoding built without arguments writes no byte-order mark at the start of a
            ' new file.
            theWriter = New StreamWriter(theStream, New UTF8Encoding)
            FilInfo = Nothing


            'Die Meldung um den Timestamp erweitern
            Text = (Now()).ToString("dd/MM/yy HH:mm:ss.fff\ \-\>\ ") & Text

            'In die Log-Datei sichern
            theWriter.WriteLine(Text)
        Catch ex As Exception

        Finally
            ' The nested Try/Finally blocks make Close, Dispose and the reset to Nothing run even
            ' if Flush throws. Errors while opening or writing are swallowed by the empty Catch.
            If Not theWriter Is Nothing Then
                Try
                    theWriter.Flush()
                Finally
                    Try
                        theWriter.Close()
                    Finally
                        Try
                            theWriter.Dispose()
                        Finally
                            theWriter = Nothing
                        End Try
                    End Try
                End Try
            End If

            ' Closing the StreamWriter normally closes the underlying stream too, so CanWrite is
            ' then False and only Dispose runs. The full close path matters when the writer was
            ' never created.
            If Not theStream Is Nothing Then
                Try
                    If theStream.CanWrite Then
                        Try
                            theStream.Flush()
                        Finally
                            Try
                                theStream.Close()
                            Catch ex As Exception

                            End Try
                        End Try
                    End If
                Finally
                    Try
                        theStream.Dispose()
                    Finally
                        theStream = Nothing
                    End Try
                End Try
            End If
        End Try
    End Sub
    '*********************************** [EIGENSCHAFTEN] ***********************************
    Public ReadOnly Property HasException() As Boolean
        Get
            Return Not (prtLastExcept Is Nothing)
        End Get
    End Property

    Public ReadOnly Property LastException() As Exception
        Get
            Return prtLastExcept
        End Get
    End Property

    Public ReadOnly Property HasResult() As Boolean
        Get
            Return Not (prtResult Is Nothing)
        End Get
    End Property

    Public ReadOnly Property Result() As Object
        Get
            Return prtResult
        End Get
    End Property

    Public ReadOnly Property HasInnerResult() As Boolean
        Get
            Return Not (prtInnerResult Is Nothing)
        End Get
    End Property

    Public ReadOnly Property InnerResult() As Object
        Get
            Return prtInnerResult
        End Get
    End Property

    Public Property LogFile() As String
        Get
            Return prtLogFile
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "" before Trim, so assigning
            ' Nothing stores an empty path.
            prtLogFile = (String.Empty + value).Trim
        End Set
    End Property

    Public Function getNews(ByVal NewsCommand As String, ByVal WithAutoMsg As Boolean) As Boolean
        ' Assigning to the function name sets the return value. The message box is shown only when
        ' the call failed and WithAutoMsg is True.
        getNews = getNews(NewsCommand)
        If Not getNews Then
            If WithAutoMsg Then ShowMsgBox()
        End If
    End Function

    Public Function getNews(ByVal NewsCommand As String) As Boolean
        Try : RaiseEvent TmxGtwAccAction(Me, New TmxGatewayAccessActionEventArg("Abruf von Neuigkeiten..."))
            ' True is the default result and is changed only on a failure path.
            getNews = True
            Call ResetClass()
            Dim theParam As New TmxParameters
            theParam.Add("NewsCmd", New TmxParamItem("NewsCmd", NewsCommand, TmxParamDataTypes.String))
            ' A False from SendCommand returns False without setting prtGtwErrMsg. ShowMsgBox then
            ' falls back to the connection's "gwerror" data. The Finally block still raises the
            ' closing event.
            If prtDataConn.SendCommand("GetNews", theParam) Then
                ' The type comparison is case-sensitive. For any other type the call still returns
                ' True, but HasResult is False.
                If prtDataConn.ResultDataType = "NewsRTF" Then
                    ' ASCII decoding turns every byte above 127 into '?'.
                    prtResult = New ASCIIEncoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            getNews = False
            prtLastExcept = ex
            ' Status code -1 marks an error caught locally rather than one reported by the server.
            prtGtwErrMsg = New TmxCommonRetCode(-1, _
                           "Fehler beim News-Abruf", _
                           "Beim Abrufen der aktuellen Weltenor-Nachrichten trat folgender Fehler auf:" & vbNewLine & vbNewLine & ex.Message, _
                           True, "Fehler beim Nachrichten-Abruf!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
        Finally
            RaiseEvent TmxGtwAccAction(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    Public Function GetServerTime(ByRef ServerDateTime As DateTime) As Boolean
        Try : RaiseEvent TmxGtwAccAction(Me, New TmxGatewayAccessActionEventArg("Zeitabgleich mit Server ..."))
            GetServerTime = True
            Call ResetClass()
            Dim theParam As New TmxParameters
            If prtDataConn.SendCommand("ServerDateTime", theParam) Then
                ' The payload is UTF-8 text holding an Int64, and DateTime.FromBinary reads it as
                ' the binary DateTime form including its Kind. If parsing fails the Catch handles
                ' it and ServerDateTime keeps its incoming value.
                prtResult = New UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData))
                ServerDateTime = DateTime.FromBinary(Int64.Parse(CStr(prtResult)))
                If prtDataConn.ResultDataType = "NewsRTF" Then

                End If
            Else
                Return False
            End If

        Catch ex As Exception
            GetServerTime = False
            prtLastExcept = ex
            prtGtwErrMsg = New TmxCommonRetCode(-1, _
                           "Fehler bei der Synchronisation", _
                           "Beim Abrufen der Server-Zeit trat folgender Fehler auf:" & vbNewLine & vbNewLine & ex.Message, _
                           True, "Fehler beim Zeitabgleich!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
        Finally
            RaiseEvent TmxGtwAccAction(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    Public Function GetOK(ByVal NewLogIn As Boolean) As Boolean
        Dim theRetOK As Boolean = False
        Try : RaiseEvent TmxGtwAccAction(Me, New TmxGatewayAccessActionEventArg("Teste Verbindung ..."))
            theRetOK = True
            Call ResetClass()
            Dim theParam As New TmxParameters
            theParam.Add("Data", New TmxParamItem("Data", "GetOK", TmxParamDataTypes.Base64))
            ' Both waits are shortened to 4 for the connection test. The Finally block sets them
            ' to 10 whatever they were before the call.
            prtDataConn.WaitForReadyTime = 4
            prtDataConn.WaitForRespTime = 4
            If prtDataConn.SendCommand("GetOK", theParam) Then
                ' The comparison is case-insensitive, so any casing of "GetOK" counts as success.
                If prtDataConn.ResultDataType.ToLower = "GetOK".ToLower Then
                    theRetOK = True
                Else
                    theRetOK = False
                End If
            Else
                'Hat die Funktion einen Login-Fehler zurückgeliefert?
                If prtGtwErrMsg Is Nothing Then prtGtwErrMsg = ptctGetMsgBoxData()
                ' Status codes 1000 to 1099 are treated as login errors and return at once, with
                ' no reconnect. For example, 1005 stops here, while 1100 continues on to the
                ' reconnect attempt.
                If Not prtGtwErrMsg Is Nothing AndAlso (prtGtwErrMsg.StatusCode >= 1000 And prtGtwErrMsg.StatusCode < 1100) Then
                    theRetOK = False
                    Return False
                End If
                theRetOK = False
            End If

            'Wenn Charakter oder unerwartete Daten, dann aufräumen
            If Not theRetOK And NewLogIn Then
                ' The reconnect and retry happen only when NewLogIn is True. The retry passes
                ' False, so there is at most one retry. Both the inner and outer Finally blocks
                ' run, so listeners receive the closing True event twice.
                If prtDataConn.ReConnect(False, 4) Then
                    theRetOK = GetOK(False)
                    Return theRetOK
                Else
                    Return False
                End If
            End If
        Catch ex As Exception
            theRetOK = False
            prtLastExcept = ex
            prtGtwErrMsg = New TmxCommonRetCode(-1, _
                           "Fehler beim Verbindungstest.", _
                           "Beim Testen der aktuellen Verbindung trat folgender Fehler auf:" & vbNewLine & vbNewLine & ex.Message, _
                           True, "Fehler beim Verbindungstest!", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly)
        Finally
            prtDataConn.WaitForReadyTime = 10
            prtDataConn.WaitForRespTime = 10
            ' theRetOK always matches the value of every Return inside the Try, so assigning it
            ' here gives the same result on each path, including after an exception.
            GetOK = theRetOK
            RaiseEvent TmxGtwAccAction(Me, New TmxGatewayAccessActionEventArg(True))
        End Try
    End Function

    ''' <summary>
    ''' Shows the stored error record, or else one parsed from the connection's last result. Every
    ''' exception is swallowed, so the call never fails.
    ''' </summary>
    Public Overridable Sub ShowMsgBox()
        Try
            If prtGtwErrMsg Is Nothing Then prtGtwErrMsg = ptctGetMsgBoxData()
            If Not prtGtwErrMsg Is Nothing Then prtGtwErrMsg.ShowMsgBox()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns a clone of the record decoded from the connection's Base64 UTF-8 result data when
    ''' its type is "gwerror" in any casing. Otherwise it returns Nothing, and any decoding or
    ''' parsing error also yields Nothing.
    ''' </summary>
    Protected Function ptctGetMsgBoxData() As TmxCommonRetCode
        Try
            If Not prtDataConn Is Nothing Then
                If prtDataConn.ResultDataType.ToLower = "gwerror" Then
                    Dim theGtwError As New TmxCommonRetCode(New UTF8Encoding().GetString(Convert.FromBase64String(prtDataConn.ResultData)))
                    Return theGtwError.MyClone
                Else : Return Nothing
                End If
            Else : Return Nothing
            End If
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
End Class
