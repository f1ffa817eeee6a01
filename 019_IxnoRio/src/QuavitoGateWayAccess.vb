' Provides the per-user gateway layer on top of the shared gateway base class: file output
' locations, permission checks, display of server results, and file operations on data blobs.
' Every constructor hands the database connection to the base class and stores the Dallavel
' connection, and some also apply a work year or a message-box mode. The output folder properties
' all derive from one base path, the client ID and the four-digit work year, so callers must set
' BaseOutDir before using them. HandleRight uses the owner control or form as the parent of its
' message box. The blob helpers report failure with a False return and do not throw.
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports Weltenor.Server.Clients

Partial Friend Class QuavitoGateWayAccess

    Inherits Weltenor.Server.Clients.TmxGatewayAccessBaseClass
    Implements IDisposable

#Region "Ereignisse"

    Friend Event QuavitoDataProgress As QuavitoDataPrgrsEventHandler

#End Region

#Region "Konstriktoren"

    ''' <summary>
    ''' Takes the year and company from the connection itself; _WorkYear is assigned directly, so
    ''' the 2010–2099 clamp in the WorkYear setter does not apply here.
    ''' </summary>
    Friend Sub New(ByRef DataConn As QuavitoDbSvrConn, ByVal DallavelConn As Weltenor.Comm.DALLAVEL.TmxDallavel)
        MyBase.New(DataConn)

        SetWorkComp()
        InitBaseData()
        _WorkYear = DataConn.UserWorkYear
        _CltID = DataConn.UserCompany
        _DallavelConn = DallavelConn

    End Sub

    ''' <summary>
    ''' The year goes through the WorkYear setter, so the stored value is clamped. The argument is
    ''' also written to the connection's UserWorkYear.
    ''' </summary>
    Friend Sub New(ByRef DataConn As QuavitoDbSvrConn, ByVal WrkYear As Integer, ByVal DallavelConn As Weltenor.Comm.DALLAVEL.TmxDallavel)
        MyBase.New(DataConn)

        SetWorkComp()
        InitBaseData()
        WorkYear = WrkYear
        prtDataConn.UserWorkYear = WrkYear
        _DallavelConn = DallavelConn

    End Sub

    ''' <summary>
    ''' Leaves the work year to whatever the base construction, SetWorkComp and InitBaseData
    ''' establish; only the message-box mode is set here.
    ''' </summary>
    Friend Sub New(ByRef DataConn As QuavitoDbSvrConn, ByVal MsgBoxAuto As Boolean, ByVal DallavelConn As Weltenor.Comm.DALLAVEL.TmxDallavel)
        MyBase.New(DataConn)

        SetWorkComp()
        InitBaseData()
        ShowMsgBoxAutom = MsgBoxAuto
        _DallavelConn = DallavelConn

    End Sub

    ''' <summary>
    ''' Unlike the two-argument year overload, WorkYear is assigned before SetWorkComp and
    ''' InitBaseData run, so both already see the clamped year.
    ''' </summary>
    Friend Sub New(ByRef DataConn As QuavitoDbSvrConn, ByVal WrkYear As Integer, ByVal MsgBoxAuto As Boolean, ByVal DallavelConn As Weltenor.Comm.DALLAVEL.TmxDallavel)
        MyBase.New(DataConn)

        WorkYear = WrkYear
        SetWorkComp()
        InitBaseData()
        ShowMsgBoxAutom = MsgBoxAuto
        prtDataConn.UserWorkYear = WrkYear
        _DallavelConn = DallavelConn

    End Sub

#End Region

#Region "Eigenschaften"

    ''' <summary>
    ''' Parent for the permission hint in HandleRight. When both owners are set, the control takes
    ''' precedence over the form.
    ''' </summary>
    Friend WriteOnly Property OwnerControl As Windows.Forms.Control
        Set(ByVal value As Windows.Forms.Control)

            _OwnerControl = value

        End Set
    End Property

    Friend WriteOnly Property OwnerForm As Windows.Forms.Form
        Set(ByVal value As Windows.Forms.Form)

            _OwnerForm = value

        End Set
    End Property

    Friend ReadOnly Property ClientID As String
        Get

            ' Concatenating with String.Empty turns a Nothing _CltID into an empty string, so Trim
            ' cannot throw and the result is never Nothing.
            Return String.Concat(String.Empty, _CltID).Trim

        End Get
    End Property

    Friend Property ShowMsgBoxAutom As Boolean
        Get

            Return _ShowMsgBox

        End Get
        Set(ByVal value As Boolean)

            _ShowMsgBox = value

        End Set
    End Property

    Friend Property WorkYear As Integer
        Get

            Return _WorkYear

        End Get
        Set(ByVal value As Integer)

            ' Keeps the year within 2010..2099, for example 0 becomes 2010, 3000 becomes 2099, and
            ' values inside the range are kept unchanged.
            Select Case value

                Case Is < 2010
                    _WorkYear = 2010

                Case Is > 2099
                    _WorkYear = 2099

                Case Else
                    _WorkYear = value

            End Select

        End Set
    End Property

    Friend Property BaseOutDir As String
        Get

            Return _BaseDir

        End Get
        Set(ByVal value As String)

            ' Same null-safe trim as ClientID. An empty or whitespace-only value falls back to the
            ' application path.
            _BaseDir = String.Concat(String.Empty, value).Trim
            If String.IsNullOrEmpty(_BaseDir) Then
                _BaseDir = GblAppSetting.AppPath
            End If

        End Set
    End Property

    Friend ReadOnly Property UserLoggedIn As Boolean
        Get

            ' Without a connection object, the user counts as not logged in rather than raising an
            ' exception.
            If prtDataConn Is Nothing = False Then
                Return prtDataConn.UserLogedIn
            Else
                Return False
            End If

        End Get
    End Property

    Friend ReadOnly Property ConnectionEstablished As Boolean
        Get

            If prtDataConn Is Nothing = False Then
                Return prtDataConn.ConnectionEstablished
            Else
                Return False
            End If

        End Get
    End Property

    Friend ReadOnly Property DirOutBase As String
        Get
            ' Nothing is inserted between _BaseDir and the client ID, so the base path must end
            ' with a backslash. For example, base "D:\Out\", client "A1" and year 2010 give
            ' "D:\Out\A1\2010\". The raw _CltID is used here, not the trimmed ClientID.
            Return String.Concat(_BaseDir, _CltID, "\", _WorkYear.ToString("0000"), "\")
        End Get
    End Property

    Friend ReadOnly Property DirOutBasePDF As String
        Get
            Return String.Concat(DirOutBase, "PDF\")
        End Get
    End Property

    Friend ReadOnly Property DirOutBaseCSV As String
        Get
            Return String.Concat(DirOutBase, "CSV\")
        End Get
    End Property

    Friend ReadOnly Property DirPdfOutAbr As String
        Get
            ' The subfolder names come from the application settings and are appended unchanged to
            ' the per-client, per-year folder.
            Return String.Concat(DirOutBase, GblAppSetting.PdfAbrDir)
        End Get
    End Property

    Friend ReadOnly Property DirPdfOutShifts As String
        Get
            Return String.Concat(DirOutBase, GblAppSetting.PdfShiftDir)
        End Get
    End Property

    Friend ReadOnly Property DirPdfOutCars As String
        Get
            Return String.Concat(DirOutBase, GblAppSetting.PdfCarDir)
        End Get
    End Property

    Friend ReadOnly Property DirPdfOutEmploy As String
        Get
            Return String.Concat(DirOutBase, GblAppSetting.PdfDrvDir)
        End Get
    End Property

    Friend ReadOnly Property DirExptOutCSV As String
        Get
            Return String.Concat(DirOutBase, GblAppSetting.ExptCsvDir)
        End Get
    End Property

    Friend ReadOnly Property DirExptOutInsika As String
        Get
            Return String.Concat(DirOutBase, GblAppSetting.ExptInsikaDir)
        End Get
    End Property

    Friend ReadOnly Property DirExptOutLexware As String
        Get
            Return String.Concat(DirOutBase, GblAppSetting.ExptLexwDir)
        End Get
    End Property

    Friend ReadOnly Property DirExptOutkasse As String
        Get
            Return String.Concat(DirOutBase, GblAppSetting.ExptKasseDir)
        End Get
    End Property

    Friend ReadOnly Property ResultDataType As String
        Get

            Return _ResultDataType

        End Get
    End Property

    Friend ReadOnly Property TarifInfo As String
        Get
            Return _TarifInfo
        End Get
    End Property

#End Region

#Region "Methoden"

    Friend Function HandleRight(ByVal RightName As String) As Boolean

        ' Convenience overload that always shows the hint when the right is missing.
        Return HandleRight(RightName, True)

    End Function

    Friend Function HandleRight(ByVal RightName As String, ByVal ShowMsg As Boolean) As Boolean

        Dim RetVal As Boolean
        Dim bHasRight As Boolean
        Dim sMsg As String

        Try

            'Prüfen, ob ein Rechtehandler vorhanden ist
            bHasRight = True
            ' Without a rights handler, or when it reports no rights loaded, access is denied
            ' regardless of the requested name.
            If _RightHndlr Is Nothing Then
                bHasRight = False
            ElseIf _RightHndlr.RightsAvailable = False Then
                bHasRight = False
            End If

            'Wenn ein Rechtehandler vorhanden ist, 
            'Berechtigung abfragen
            If bHasRight Then

                ' "Loaded" is answered True whenever a usable handler exists, without asking the
                ' handler for that right.
                If RightName.Equals("Loaded") Then
                    bHasRight = True

                ElseIf _RightHndlr.HasRight(RightName) = False Then

                    'Benötigtes Recht nicht vorhanden, prüfen
                    'ob der Benutzer HelpDesk- oder Admin ist
                    bHasRight = _RightHndlr.UserIsAdmin Or _RightHndlr.UserIsHelpDesk

                Else

                    bHasRight = True

                End If

            End If

            RetVal = bHasRight

            'Wenn die Berechtigung nicht erteilt wurde,
            'Meldung anzeigen, wenn dies gewünscht wurde
            If RetVal = False And ShowMsg Then

                sMsg = "Für die ausgewählte Funktionen fehlen Ihnen die notwendigen Berechtigungen!" & vbCrLf & vbCrLf
                ' The wording distinguishes a function not included in the company's tariff
                ' (HasCompRight False) from a user account that lacks the permission.
                If _RightHndlr.HasCompRight(RightName) = False Then
                    sMsg &= "Ihr Tarif beinhaltet diese Funktion nicht. Bitte setzen Sie sich mit WELTENOR in Verbindung wenn Sie eine Freischaltung wünschen."
                Else
                    sMsg &= "Ihr Benutzerkonto enthält nicht die notwendigen Freigaben. Setzen Sie sich bitte mit der in Ihrem Unternehmen für die Rechtevergabe zuständigen Person in Verbindung oder mit Weltenor, wenn Sie unser direkter Vertragspartner " & vbCrLf & "(Betriebsinhaber/-geschäftsführer) sind."
                End If

                ' Select Case True picks the first matching owner: control, then form, otherwise a
                ' message box without a parent.
                Select Case True

                    Case _OwnerControl Is Nothing = False
                        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(_OwnerControl, sMsg, "Fehlende Berechtigungen!", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information)

                    Case _OwnerForm Is Nothing = False
                        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(_OwnerForm, sMsg, "Fehlende Berechtigungen!", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information)

                    Case Else
                        Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(sMsg, "Fehlende Berechtigungen!", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information)

                End Select

            End If

        Catch ex As Exception

            ' Any exception, including a Nothing RightName failing at Equals, results in a denial,
            ' and no message is shown for it.
            RetVal = False

        End Try

        Return RetVal

    End Function

    ''' <summary>
    ''' Result is only read here. It is dispatched by its runtime type to one of four message
    ''' variants, and exceptions raised while showing them are swallowed.
    ''' </summary>
    Friend Sub ShowDallavelRes(ByVal Owner As System.Windows.Forms.IWin32Window, ByRef Result As Object)

        Dim DallavelResObj As Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult
        Dim DallavelErrObj As Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj
        Dim sMsg As String
        Dim sTitle As String
        Dim SyMode As Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode

        Try

            sTitle = "Verarbeitungsproblem"
            sMsg = String.Empty
            SyMode = Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.None

            If Result Is Nothing = True Then

                Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Owner, "Die Abfrage konnte nicht ausgeführt werden", sTitle, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Warning)

            ElseIf TypeOf Result Is Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult = True Then

                DallavelResObj = DirectCast(Result, Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDbAccResult)

                ' IsError selects the title prefix and the icon: "Serverfehler" with ErrorStop, or
                ' "Servernachricht" with Information. A non-empty ErrTitle is appended after ": ".
                If DallavelResObj.IsError = True Then

                    sTitle = "Serverfehler"
                    If String.IsNullOrEmpty(DallavelResObj.ErrTitle) = False Then
                        sTitle &= ": " & DallavelResObj.ErrTitle
                    End If

                    ' A non-zero DbRetVal is put before the text. For example, 12 with message "x"
                    ' gives "Fehlernummer: 12", a blank line, then "x". With zero, only the
                    ' message is shown.
                    If DallavelResObj.DbRetVal <> 0 Then
                        sMsg = "Fehlernummer: " & DallavelResObj.DbRetVal.ToString & vbCrLf & vbCrLf & DallavelResObj.DbMessage
                    Else
                        sMsg = DallavelResObj.DbMessage
                    End If

                    Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Owner, sMsg, sTitle, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.ErrorStop)

                Else

                    sTitle = "Servernachricht"
                    If String.IsNullOrEmpty(DallavelResObj.ErrTitle) = False Then
                        sTitle &= ": " & DallavelResObj.ErrTitle
                    End If

                    If DallavelResObj.DbRetVal <> 0 Then
                        sMsg = "Meldungsnummer: " & DallavelResObj.DbRetVal.ToString & vbCrLf & vbCrLf & DallavelResObj.DbMessage
                    Else
                        sMsg = DallavelResObj.DbMessage
                    End If

                    Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Owner, sMsg, sTitle, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Information)

                End If

                DallavelResObj = Nothing

            ElseIf TypeOf Result Is Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj = True Then

                DallavelErrObj = DirectCast(Result, Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api.TmxDallavelErrorObj)
                ' Error objects go to the detailed error dialog, which also receives the error
                ' source.
                sMsg = "Fehlernummer: " & DallavelErrObj.ErrCode.ToString & vbCrLf & vbCrLf & DallavelErrObj.ErrMessage
                Weltenor.Common.Gui.QuavitoMsgBox.ShowError(Owner, DallavelErrObj.ErrTitle, sMsg, DallavelErrObj.ErrSource, Nothing, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.ErrorStop)
                DallavelErrObj = Nothing

            Else

                ' Any other type is reported by name, so unexpected server payloads can be
                ' identified from the dialog.
                sMsg = "Die Abfrage konnte nicht ausgeführt werden." & vbCrLf & "Es wurde ein unerwarteter Datentyp empfangen." & vbCrLf & vbCrLf & "Datentyp: " & Result.GetType.Name
                Weltenor.Common.Gui.QuavitoMsgBox.ShowHint(Owner, sMsg, sTitle, Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Warning)

            End If

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns False when the source is missing or the copy throws. The destination folder is not
    ''' created here, so it has to exist already.
    ''' </summary>
    Friend Function BlobCopy(ByVal BlobSourceFile As String, ByVal Destination As String) As Boolean

        Dim FISrc As System.IO.FileInfo
        Dim FIDest As System.IO.FileInfo

        Try

            FISrc = New System.IO.FileInfo(BlobSourceFile)
            FIDest = New System.IO.FileInfo(Destination)

            If FISrc.Exists = False Then
                Return False
            End If


            ' FileInfo.CopyTo without the overwrite flag throws if the target exists, so an
            ' existing target is deleted first.
            If FIDest.Exists = True Then
                FIDest.Delete()
            End If

            FISrc.CopyTo(Destination)

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Friend Function BlobMove(ByVal BlobSourceFile As String, ByVal Destination As String) As Boolean

        Dim FISrc As System.IO.FileInfo
        Dim FIDest As System.IO.FileInfo

        Try

            FISrc = New System.IO.FileInfo(BlobSourceFile)
            FIDest = New System.IO.FileInfo(Destination)

            If FISrc.Exists = False Then
                Return False
            End If


            ' An existing target proves its folder exists. Otherwise, the folder is created so the
            ' copy can succeed.
            If FIDest.Exists = True Then
                FIDest.Delete()
            Else
                If FIDest.Directory.Exists = False Then
                    FIDest.Directory.Create()
                End If
            End If

            FISrc.CopyTo(Destination)
            ' A failure to delete the source is ignored. The method still returns True, and both
            ' copies then remain.
            Try
                FISrc.Delete()
            Catch ex As Exception

            End Try

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    Friend Function BlobDelete(ByVal BlobSourceFile As String) As Boolean

        Dim FISrc As System.IO.FileInfo

        Try

            FISrc = New System.IO.FileInfo(BlobSourceFile)

            ' A missing file yields False rather than True, so callers cannot treat "already gone"
            ' as success.
            If FISrc.Exists = False Then
                Return False
            End If


            FISrc.Delete()
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Splits one text file into consecutive parts, one per entry of Destinations, at lines equal
    ''' to the separator marker; the marker lines themselves are not written. Lines are read with
    ''' EncS and written with EncD, both defaulting to UTF-8. For example, source lines a, b,
    ''' marker, c with three destinations give a+b in the first file and c in the second. The third
    ''' file is not touched, and the result is True.
    ''' </summary>
    Friend Function BlobMFCopy(ByVal Source As String, ByVal Destinations As Microsoft.VisualBasic.Collection, ByVal OverWriteDest As Boolean,
                         ByVal EncS As System.Text.Encoding, ByVal EncD As System.Text.Encoding) As Boolean

        Dim FIS As System.IO.FileInfo
        Dim FID As System.IO.FileInfo
        Dim FSrc As System.IO.FileStream = Nothing
        Dim FDest As System.IO.FileStream = Nothing
        Dim SWT As System.IO.StreamWriter = Nothing
        Dim sLine As String
        Dim sDest As String
        Dim bSep As Boolean

        Try

            FIS = New System.IO.FileInfo(Source)
            If FIS.Exists = False Then
                Return False
            End If

            FSrc = New System.IO.FileStream(Source, IO.FileMode.Open, System.IO.FileAccess.Read)
            FIS = Nothing

            If EncS Is Nothing = True Then
                EncS = New System.Text.UTF8Encoding
            End If
            If EncD Is Nothing = True Then
                EncD = New System.Text.UTF8Encoding
            End If

            sLine = Nothing
            bSep = False
            ' Each item of the Collection is converted to String. An item that cannot be converted
            ' throws and ends in False.
            For Each sDest In Destinations

                bSep = False
                FID = New System.IO.FileInfo(sDest)
                If FID.Exists = True Then
                    ' Without OverWriteDest, an existing destination returns False at once. Parts
                    ' already written to earlier destinations stay on disk.
                    If OverWriteDest = True Then
                        ' Truncate empties the existing file so a shorter part leaves no old
                        ' content behind.
                        FDest = New System.IO.FileStream(sDest, IO.FileMode.Truncate, System.IO.FileAccess.Write)
                    Else
                        Return False
                    End If
                Else

                    If FID.Directory.Exists = False Then
                        FID.Directory.Create()
                    End If

                    ' CreateNew is used because the file was just found missing. If it appears in
                    ' the meantime, this throws and the method returns False.
                    FDest = New System.IO.FileStream(sDest, IO.FileMode.CreateNew, System.IO.FileAccess.Write)
                End If
                FID = Nothing

                'BlobCopy...
                SWT = New System.IO.StreamWriter(FDest, EncD)

                Do
                    ' A Nothing from ReadStreamLine is treated as end of input, which also ends
                    ' the current part.
                    sLine = ReadStreamLine(FSrc, EncS)
                    If sLine Is Nothing = False Then
                        If sLine.Equals("<--- QUAVITO-FILE-SEPARATOR--->") = False Then
                            SWT.WriteLine(sLine)
                        Else
                            bSep = True
                        End If
                    Else
                        bSep = True
                    End If
                Loop Until bSep = True

                ' The loop only exits with bSep True, so this block runs after every part and
                ' closes that part's writer and file before the next destination opens.
                If bSep = True Then

                    If SWT Is Nothing = False Then
                        Try
                            SWT.Flush()
                        Catch ex As Exception

                        End Try
                        Try
                            ' Closing the StreamWriter also closes FDest beneath it.
                            SWT.Close()
                        Catch ex As Exception

                        End Try
                        Try
                            SWT.Dispose()
                        Catch ex As Exception

                        End Try
                        SWT = Nothing
                    End If

                    If FDest Is Nothing = False Then
                        Try
                            ' Once the writer has closed the stream, CanWrite is False, so the
                            ' flush is skipped instead of throwing.
                            If FDest.CanWrite = True Then
                                FDest.Flush()
                            End If
                        Catch ex As Exception

                        End Try
                        Try
                            FDest.Close()
                        Catch ex As Exception

                        End Try
                        Try
                            FDest.Dispose()
                        Catch ex As Exception

                        End Try
                        FDest = Nothing
                    End If

                End If

                ' When the source is exhausted, no further destinations are opened, even if the
                ' collection has more entries. If the source has more parts than destinations, the
                ' extra parts are not written anywhere.
                If sLine Is Nothing = True Then Exit For

            Next

            Return True

        Catch ex As Exception

            Return False

        Finally

            ' Releases whatever is still open after an exception or an early Return, and always
            ' closes the source stream.
            If SWT Is Nothing = False Then
                Try
                    SWT.Flush()
                Catch ex As Exception

                End Try
                Try
                    SWT.Close()
                Catch ex As Exception

                End Try
                Try
                    SWT.Dispose()
                Catch ex As Exception

                End Try
                SWT = Nothing
            End If

            If FDest Is Nothing = False Then
                Try
                    If FDest.CanWrite = True Then
                        FDest.Flush()
                    End If
                Catch ex As Exception

                End Try
                Try
                    FDest.Close()
                Catch ex As Exception

                End Try
                Try
                    FDest.Dispose()
                Catch ex As Exception

                End Try
                FDest = Nothing
            End If

            If FSrc Is Nothing = False Then
                Try
                    FSrc.Close()
                Catch ex As Exception

                End Try
                Try
                    FSrc.Dispose()
                Catch ex As Exception

                End Try
                FSrc = Nothing
            End If

        End Try

    End Function

#End Region

End Class
