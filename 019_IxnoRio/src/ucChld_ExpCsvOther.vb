' Provides a user control for choosing a shift data export, writing it to disk and opening the
' result. The host calls QuavitoInitControl first with the gateway object, because the selection
' and export handlers use it. The host may also set the filter IDs, the date range and the shift
' IDs through the properties. The handlers of the check panels keep the export kind and option
' choices mutually exclusive and rewrite the target path whenever the kind changes. HandleBtnExp
' confirms with the user, checks the right for the chosen kind and calls GetShiftExportData3 with
' the stored filters, then writes the returned blob according to ResultDataType. HandleBtnExpView
' opens the written file together with its _SHT/_TRP partner. The shared _Intern flag stops the
' handlers from reacting to check changes that they make themselves.
Imports System.Windows.Forms
Imports System.IO
Imports System.Text
Imports Weltenor.Common.Gui
Imports Weltenor.Common.Database
Imports Weltenor.Common.Misc
Imports QuavitoGlobalDTC.QuavitoS13GeneralDTC

Public Class ucChld_ExpCsvOther
    ''' <summary>
    ''' Subfolder names appended to DirExptOutCSV. Each ends in a backslash so that a file name can
    ''' be concatenated directly.
    ''' </summary>
    Private Const cExpDirTC As String = "TaxiCom\"
    Private Const cExpDirRaw As String = "Rohdaten\"
    Private Const cExpDirUniv As String = "Universel\"
    Private Const cExpDirExcel As String = "Excel\"
    ''' <summary>
    ''' File name prefixes. UpdateFileName recognises them case-insensitively and swaps one for
    ''' another, and HandleBtnExp uses them to build timestamped default names. Each prefix ends in
    ''' its only underscore.
    ''' </summary>
    Private Const cFlePreTC As String = "TaxiComExp_"
    Private Const cFlePreRaw As String = "RohdatenExp_"
    Private Const cFlePreUniv As String = "UniversalExp_"
    Private Const cFlePreExcel As String = "ExcelExp_"

    ''' <summary>
    ''' Re-entrancy guard. It is set while a handler changes other checkboxes, so the
    ''' QuavitoCheckChanged events this raises return early instead of cascading.
    ''' </summary>
    Private _Intern As Boolean = False
    Private _LastFile As String = String.Empty
    Private _WorkDir As String = String.Empty
    Private _GtwAcc As QuavitoGateWayAccess = Nothing
    ''' <summary>
    ''' Filter IDs passed to GetShiftExportData3. HandleBtnExp ignores all three when chkFzgAll is
    ''' checked.
    ''' </summary>
    Private _DrvDbID As String = String.Empty
    Private _CarDbID As String = String.Empty
    Private _KnzDbID As String = String.Empty
    ''' <summary>
    ''' Default range from 1900-01-01 to 2100-01-01. It is passed unchanged unless the host sets
    ''' QuavitoStart or QuavitoEnde.
    ''' </summary>
    Private _Start As DateTime = New DateTime(1900, 1, 1, 0, 0, 0)
    Private _End As DateTime = New DateTime(2100, 1, 1, 0, 0, 0)
    Private _ActiveSelection As Boolean = False
    ''' <summary>
    ''' Passed to GetShiftExportData3 exactly as the host set it, apart from trimming.
    ''' </summary>
    Private _ShiftIDs As String = String.Empty

    Friend Property QuavitoLastFile() As String
        Get
            Return _LastFile
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into "" before Trim, so the setter
            ' never stores Nothing. The other string setters below follow the same pattern.
            _LastFile = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Returns True on a normal end because the result is preset. If any step throws, for example
    ''' when a folder cannot be created, it returns False, and the steps before the failure remain
    ''' in effect.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            ' Shown only for work years after 2014. For example, 2014 hides it and 2015 shows it.
            CcQuavitoCheck7.Visible = _GtwAcc.WorkYear > 2014
            With ucFleSel
                ' The dialog starts in the subfolder named by cExpDirTC and does not require the
                ' file or path to exist, so a new export name can be chosen.
                .DisplayMode = ucFileFolderDlg.QuavitoFileFolderDlgMode.QuavitoCciFileFolderFileModusOpen
                .InitialDirectory = _GtwAcc.DirExptOutCSV & cExpDirTC
                .SelectedPath = _GtwAcc.DirExptOutCSV & cExpDirTC
                .Filter = "CSV-Dateien (*.CSV)|*.CSV|Textdateien (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
                .FilterIndex = 1
                .DefaultExt = "CSV"
                .AddExtention = True
                .CheckFileExists = False
                .CheckPathExists = False
            End With
            ' _WorkDir serves as scratch here while each of the four export subfolders is created
            ' if missing.
            _WorkDir = _GtwAcc.DirExptOutCSV & cExpDirRaw
            Dim DI1 As New IO.DirectoryInfo(_WorkDir)
            If (Not DI1.Exists) Then
                DI1.Create()
            End If
            DI1 = Nothing
            _WorkDir = _GtwAcc.DirExptOutCSV & cExpDirUniv
            Dim DI2 As New IO.DirectoryInfo(_WorkDir)
            If (Not DI2.Exists) Then
                DI2.Create()
            End If
            DI2 = Nothing
            _WorkDir = _GtwAcc.DirExptOutCSV & cExpDirExcel
            Dim DI3 As New IO.DirectoryInfo(_WorkDir)
            If (Not DI3.Exists) Then
                DI3.Create()
            End If
            DI3 = Nothing
            ' The last folder prepared is the cExpDirTC one. It also becomes the initial path
            ' text, which ends in a backslash, so an immediate export gets a timestamped file
            ' name.
            _WorkDir = _GtwAcc.DirExptOutCSV & cExpDirTC
            quavitoTxtFile.Text = _GtwAcc.DirExptOutCSV & cExpDirTC
            Dim DI4 As New IO.DirectoryInfo(_WorkDir)
            If (Not DI4.Exists) Then
                DI4.Create()
            End If
            DI4 = Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    Friend Property QuavitoDrvDbID() As String
        Get
            Return _DrvDbID
        End Get
        Set(ByVal value As String)
            _DrvDbID = (String.Empty & value).Trim
        End Set
    End Property
    Friend Property QuavitoCarDbID() As String
        Get
            Return _CarDbID
        End Get
        Set(ByVal value As String)
            _CarDbID = (String.Empty & value).Trim
        End Set
    End Property
    Friend Property QuavitoKnzDbID() As String
        Get
            Return _KnzDbID
        End Get
        Set(ByVal value As String)
            _KnzDbID = (String.Empty & value).Trim
        End Set
    End Property
    Friend Property QuavitoStart() As DateTime
        Get
            Return _Start
        End Get
        Set(ByVal value As DateTime)
            _Start = value
        End Set
    End Property
    Friend Property QuavitoEnde() As DateTime
        Get
            Return _End
        End Get
        Set(ByVal value As DateTime)
            _End = value
        End Set
    End Property
    Friend Property QuavitoUsrActiveSelection() As Boolean
        Get
            Return _ActiveSelection
        End Get
        Set(ByVal value As Boolean)
            _ActiveSelection = value
            ' chkFzgSel is offered only when the host reports an active user selection.
            chkFzgSel.Visible = _ActiveSelection
        End Set
    End Property
    Friend Property QuavitoShftIDs() As String
        Get
            Return _ShiftIDs
        End Get
        Set(ByVal value As String)
            _ShiftIDs = (String.Empty & value).Trim
        End Set
    End Property

    ''' <summary>
    ''' Attaches the radio-style handler to every ccQuavitoCheck in pnlSel and the pair handler to
    ''' those in pnlExpTCom. It then makes chkPrgTCom the default export kind.
    ''' </summary>
    Private Sub ucChld_ExpCsvOther_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        For Each ChkCtrl As Control In pnlSel.Controls
            If TypeOf ChkCtrl Is ccQuavitoCheck Then
                AddHandler DirectCast(ChkCtrl, ccQuavitoCheck).QuavitoCheckChanged, AddressOf PnlSelCheckChangeHandler
            End If
        Next

        For Each ChkCtrl As Control In pnlExpTCom.Controls
            If TypeOf ChkCtrl Is ccQuavitoCheck Then
                AddHandler DirectCast(ChkCtrl, ccQuavitoCheck).QuavitoCheckChanged, AddressOf PnlExpTComCheckChangeHandler
            End If
        Next

        chkPrgTCom.Checked = True
        ' Starts disabled. The text handlers enable it only while the path names an existing file.
        btnExpView.Enabled = False
    End Sub

    Private Sub quavitoTxtFile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoTxtFile.DoubleClick
        ' Opens the folder dialog without first pointing it at the current folder, unlike the
        ' ucFleSel click.
        quavitoTxtFile.Text = GetFileName()
    End Sub

    Private Sub quavitoTxtFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoTxtFile.TextChanged
        Try
            ' FileInfo throws on invalid path characters. That case disables the button instead of
            ' failing.
            btnExpView.Enabled = New FileInfo(quavitoTxtFile.Text).Exists
        Catch ex As Exception
            btnExpView.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Makes the ccQuavitoCheck boxes in pnlSel act as one choice of export kind. chkPause15 is an
    ''' independent option and is excluded. The handler then adjusts the format panel and moves the
    ''' target path to the subfolder and prefix of the new kind.
    ''' </summary>
    Private Sub PnlSelCheckChangeHandler(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim ChangedObject As ccQuavitoCheck = DirectCast(Sender, ccQuavitoCheck)
        ' chkPause15 returns here so that toggling it neither changes the export kind nor rewrites
        ' the file name.
        If _Intern Or Sender.Equals(chkPause15) Then Exit Sub
        If ChangedObject.Checked Then
            _Intern = True
            For Each ChkCtrl As Control In pnlSel.Controls
                If TypeOf ChkCtrl Is ccQuavitoCheck And Not Sender.Equals(ChkCtrl) And Not ChkCtrl.Equals(chkPause15) Then
                    DirectCast(ChkCtrl, ccQuavitoCheck).Checked = False
                End If
            Next
            _Intern = False
        Else
            _Intern = True
            Dim SomeOfThemChecked As Boolean = False
            For Each ChkCtrl As Control In pnlSel.Controls
                If TypeOf ChkCtrl Is ccQuavitoCheck Then
                    If DirectCast(ChkCtrl, ccQuavitoCheck).Checked Then
                        SomeOfThemChecked = True
                        Exit For
                    End If
                End If
            Next
            _Intern = False
            ' After an uncheck leaves nothing checked, chkPrgTCom is checked as the fallback, so
            ' an export kind always remains selected.
            If Not SomeOfThemChecked Then
                chkPrgTCom.Checked = True
            End If
        End If

        ' Only the universal export reads the date, number and separator boxes. The Excel branches
        ' of HandleBtnExp use fixed values instead, so those boxes are hidden for them.
        pnlFmt.Visible = chkQuavitoUniversal.Checked Or chkPrgExcel.Checked
        chkFmtDteAllg.Visible = chkQuavitoUniversal.Checked
        chkFmtDteDE.Visible = chkQuavitoUniversal.Checked
        chkFmtDteEng.Visible = chkQuavitoUniversal.Checked
        chkFmtNbrDE.Visible = chkQuavitoUniversal.Checked
        chkFmtNbrEng.Visible = chkQuavitoUniversal.Checked
        chkFmtSepK.Visible = chkQuavitoUniversal.Checked
        chkFmtSepS.Visible = chkQuavitoUniversal.Checked
        chkFmtSepT.Visible = chkQuavitoUniversal.Checked

        Dim ActFileName As String = String.Empty
        Try
            ' Only the file name part of the current text is kept. Its folder is replaced below by
            ' the subfolder of the new kind.
            ActFileName = Path.GetFileName(quavitoTxtFile.Text)
        Catch ex As Exception
            ActFileName = String.Empty
        End Try


        ' The first checked box in this order wins. chkPrgTCom2 and any other box not listed match
        ' no case, so the path text stays as it was. For example, "UniversalExp_A1.CSV" becomes
        ' the raw subfolder plus "RohdatenExp_A1.TXT" when ChkRowData is checked.
        Select Case True
            Case chkPrgTCom.Checked
                ucFleSel.FilterIndex = 1
                quavitoTxtFile.Text = _GtwAcc.DirExptOutCSV & cExpDirTC & UpdateFileName(ActFileName, 1)
                ' The extension is appended only when a base name remains. When the text was a
                ' folder, UpdateFileName returns "" and the path stays a folder ending in a
                ' backslash.
                If Path.GetFileNameWithoutExtension(quavitoTxtFile.Text).Length > 0 Then
                    quavitoTxtFile.Text &= ".CSV"
                End If
            Case ChkRowData.Checked
                ucFleSel.FilterIndex = 2
                quavitoTxtFile.Text = _GtwAcc.DirExptOutCSV & cExpDirRaw & UpdateFileName(ActFileName, 0)
                If Path.GetFileNameWithoutExtension(quavitoTxtFile.Text).Length > 0 Then
                    quavitoTxtFile.Text &= ".TXT"
                End If
            Case chkQuavitoUniversal.Checked
                ucFleSel.FilterIndex = 1
                quavitoTxtFile.Text = _GtwAcc.DirExptOutCSV & cExpDirUniv & UpdateFileName(ActFileName, 3)
                If Path.GetFileNameWithoutExtension(quavitoTxtFile.Text).Length > 0 Then
                    quavitoTxtFile.Text &= ".CSV"
                End If
            Case chkPrgExcel.Checked, CcQuavitoCheck7.Checked
                ucFleSel.FilterIndex = 1
                quavitoTxtFile.Text = _GtwAcc.DirExptOutCSV & cExpDirExcel & UpdateFileName(ActFileName, 2)
                If Path.GetFileNameWithoutExtension(quavitoTxtFile.Text).Length > 0 Then
                    quavitoTxtFile.Text &= ".CSV"
                End If
        End Select

        Try
            ' Re-checks the view button for the rewritten path.
            btnExpView.Enabled = New FileInfo(quavitoTxtFile.Text).Exists
        Catch ex As Exception
            btnExpView.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Modus 0, 1, 2 and 3 select the raw, cFlePreTC, Excel and universal prefixes. An empty name
    ''' gives "". A name whose base does not start with one of the four prefixes is returned
    ''' unchanged, including its extension. Otherwise everything up to the first underscore, which
    ''' is the old prefix, is replaced and the extension is dropped. For example,
    ''' "excelexp_X_SHT.csv" with Modus 3 gives "UniversalExp_X_SHT". Any exception returns the
    ''' input unchanged.
    ''' </summary>
    Private Function UpdateFileName(ByVal FleName As String, ByVal Modus As Integer) As String
        UpdateFileName = String.Empty
        Try
            If String.IsNullOrEmpty(FleName) Then Return String.Empty
            UpdateFileName = FleName

            Dim FleNameWithoutExt As String = Path.GetFileNameWithoutExtension(FleName)
            Dim FleNameLower As String = FleNameWithoutExt.ToLower
            Dim PreFleNameFound As Boolean = FleNameLower.StartsWith(cFlePreExcel.ToLower) _
            Or FleNameLower.StartsWith(cFlePreRaw.ToLower) _
            Or FleNameLower.StartsWith(cFlePreTC.ToLower) _
            Or FleNameLower.StartsWith(cFlePreUniv.ToLower)
            ' 99 matches no mode, so Case Else keeps the name as given.
            If PreFleNameFound = False Then Modus = 99
            Dim ustrPos As Integer = FleNameWithoutExt.IndexOf("_")

            Select Case Modus
                Case 0
                    UpdateFileName = cFlePreRaw & FleNameWithoutExt.Substring(ustrPos + 1)
                Case 1
                    UpdateFileName = cFlePreTC & FleNameWithoutExt.Substring(ustrPos + 1)
                Case 2
                    UpdateFileName = cFlePreExcel & FleNameWithoutExt.Substring(ustrPos + 1)
                Case 3
                    UpdateFileName = cFlePreUniv & FleNameWithoutExt.Substring(ustrPos + 1)
                Case Else
                    UpdateFileName = FleName
            End Select
        Catch ex As Exception
            UpdateFileName = FleName
        End Try

    End Function

    ''' <summary>
    ''' Keeps two pairs opposite: chkFzgAll with chkFzgSel, and chkDataAll with chkDataNew. Whatever
    ''' is toggled sets its partner to the inverse, so exactly one box of each pair ends up checked.
    ''' _Intern stops the partner's own event from flipping the pair back.
    ''' </summary>
    Private Sub PnlExpTComCheckChangeHandler(ByVal Sender As Object, ByVal e As System.EventArgs)
        Dim ChangedObject As ccQuavitoCheck = DirectCast(Sender, ccQuavitoCheck)
        If _Intern Then Exit Sub
        _Intern = True

        Select Case True
            Case Sender.Equals(chkFzgAll)
                chkFzgSel.Checked = Not ChangedObject.Checked
            Case Sender.Equals(chkFzgSel)
                chkFzgAll.Checked = Not ChangedObject.Checked
            Case Sender.Equals(chkDataAll)
                chkDataNew.Checked = Not ChangedObject.Checked
            Case Sender.Equals(chkDataNew)
                chkDataAll.Checked = Not ChangedObject.Checked
        End Select

        _Intern = False
    End Sub

    ''' <summary>
    ''' Switches the dialog to folder mode before showing it. OK returns the dialog's FileName,
    ''' Cancel keeps the current text, and any other result returns "". Refresh repaints the control
    ''' after the dialog closes.
    ''' </summary>
    Private Function GetFileName() As String
        Dim RtnValue As String = String.Empty
        ucFleSel.DisplayMode = ucFileFolderDlg.QuavitoFileFolderDlgMode.QuavitoCciFileFolderFolderModus

        Select Case ucFleSel.ShowDialog
            Case DialogResult.OK
                RtnValue = ucFleSel.FileName
            Case DialogResult.Cancel
                RtnValue = quavitoTxtFile.Text
            Case Else
                RtnValue = String.Empty
        End Select

        Me.Refresh()
        Return RtnValue
    End Function

    Private Sub ucFleSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ucFleSel.Click
        Try
            ' An empty or malformed path throws here; the dialog then keeps its previous start folder.
            Dim FoundPath As New FileInfo(quavitoTxtFile.Text)
            If FoundPath.Directory.Exists Then
                ucFleSel.InitialDirectory = FoundPath.DirectoryName
            End If
            FoundPath = Nothing
        Catch ex As Exception
        End Try
        quavitoTxtFile.Text = GetFileName()
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        HandleBtnExp()
    End Sub
    Private Sub btnExport_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles btnExport.QuavitoEnterPressed
        HandleBtnExp()
    End Sub

    ''' <summary>
    ''' Runs in this order: the irreversible-closing confirmation, the right check for the chosen
    ''' kind, collection of the options and filters, GetShiftExportData3, building the target names,
    ''' and finally writing the blob. An answer other than Yes, or a failed right check, leaves
    ''' without requesting data.
    ''' </summary>
    Private Sub HandleBtnExp()
        Dim DrvID As String = String.Empty
        Dim CarID As String = String.Empty
        Dim KnzID As String = String.Empty
        Dim OnlyNewData As Boolean = False
        Dim PauseCorr As Boolean = False
        Dim SimpleUserSelection As Boolean = False
        Dim ExptTyp As Integer = 0
        Dim HdrExp As Boolean = False
        Dim NbrOpt As Integer = 1 'Zahlenausgabeoption: 0=Englisch 1=Deutsch
        Dim DteOpt As Integer = 1 'Datumsausgabeoption: 0=Englisch 1=Deutsch 2=Allgemeines Datumsformat
        ' These defaults are passed for every kind. Only the universal and Excel branches below
        ' change them.
        Dim SepOpt As String = ";"
        Dim DialogAnswer As MsgBoxResult
        Dim InfDlgText As String = "Das Exportieren von Daten bedeutet gleichzeitig einen Schichtabschluß!" & vbCrLf _
        & "Abgeschlossene Schichten können nicht weiter bearbeitet werden, es können" & vbCrLf _
        & "nach Abschluß auch keine Zu- und Abschreibungen mehr vorgenommen werden." & vbCrLf & vbCrLf _
        & "DER SCHICHTABSCHLUSS KANN NICHT MEHR RÜCKGÄNGIG GEMACHT WERDEN!" & vbCrLf & vbCrLf _
        & "Wollen Sie dennoch die Daten exportieren?"

        DialogAnswer = QuavitoMsgBox.ShowYesNo(Me, InfDlgText, "!!! -> Sicherheitsabfrage <- !!!", ucQuavitoMsg.SymbolMode.MBExclam)
        Select Case True
            ' Anything but Yes, including closing the box, aborts before any right check or data
            ' request.
            Case Not DialogAnswer = MsgBoxResult.Yes
                Return
        End Select

        ' The first checked box in this order decides ExptTyp. chkPrgTCom and chkPrgTCom2 share
        ' one right string but request different export types. When no case matches, ExptTyp keeps
        ' 0.
        Select Case True
            Case chkPrgTCom.Checked
                ExptTyp = QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptCsvTCom
                If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\CSV\TxiCom") Then
                    Exit Sub
                End If
            Case chkPrgTCom2.Checked
                ExptTyp = QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptCsvTCom2
                If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\CSV\TxiCom") Then
                    Exit Sub
                End If
            Case CcQuavitoCheck2.Checked, CcQuavitoCheck3.Checked
            Case ChkRowData.Checked
                If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\Dta\RawDta") Then
                    Exit Sub
                End If
                ExptTyp = QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptRAW
            Case chkQuavitoUniversal.Checked
                If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\CSV\Univrs") Then
                    Exit Sub
                End If
                ExptTyp = QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptQuavito
                HdrExp = chkFmtHdr.Checked
                ' If no separator or date box is checked, the defaults ";" and 1 remain. The
                ' handlers at the end of the class normally keep exactly one box checked in each
                ' group. NbrOpt becomes 1 only when chkFmtNbrDE is checked.
                Select Case True
                    Case chkFmtSepK.Checked
                        SepOpt = ","
                    Case chkFmtSepS.Checked
                        SepOpt = ";"
                    Case chkFmtSepT.Checked
                        SepOpt = ControlChars.Tab
                End Select
                Select Case True
                    Case chkFmtDteAllg.Checked
                        DteOpt = 2
                    Case chkFmtDteDE.Checked
                        DteOpt = 1
                    Case chkFmtDteEng.Checked
                        DteOpt = 0
                End Select
                If chkFmtNbrDE.Checked Then
                    NbrOpt = 1
                Else
                    NbrOpt = 0
                End If
            ' Both Excel options force English numbers, date option 1 and a comma separator,
            ' whatever the format boxes say. chkPrgExcel requests the same type as the universal
            ' export and is told apart later by chkPrgExcel.Checked, which decides the file prefix
            ' and the encoding.
            Case chkPrgExcel.Checked
                If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\CSV\ExclDE") Then
                    Exit Sub
                End If
                ExptTyp = QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptQuavito
                NbrOpt = 0
                DteOpt = 1
                SepOpt = ","
                HdrExp = chkFmtHdr.Checked
            Case CcQuavitoCheck7.Checked
                If Not _GtwAcc.HandleRight("FtClt\1.0\Exprt\CSV\ExclDE") Then
                    Exit Sub
                End If
                ExptTyp = QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptQuavitoExcel
                NbrOpt = 0
                DteOpt = 1
                SepOpt = ","
                HdrExp = chkFmtHdr.Checked
        End Select

        DrvID = _DrvDbID
        CarID = _CarDbID
        KnzID = _KnzDbID

        OnlyNewData = False
        SimpleUserSelection = False
        ' Clearing all three IDs removes the driver, car and Knz filters, so the export covers
        ' every vehicle in the date range.
        If chkFzgAll.Checked Then
            DrvID = String.Empty
            CarID = String.Empty
            KnzID = String.Empty
        End If

        ' SimpleUserSelection is False on every path, so only OnlyNewData depends on chkDataNew.
        If chkDataNew.Checked = True Then
            SimpleUserSelection = False
            OnlyNewData = True
        End If

        ' The owner is set again right before the request, as in QuavitoInitControl.
        _GtwAcc.OwnerControl = Me
        ' The pause option counts only while chkPause15 is both checked and visible. When the call
        ' returns False, the method ends with no file and no message.
        If _GtwAcc.GetShiftExportData3(DrvID, CarID, KnzID, _Start, _End, SimpleUserSelection, OnlyNewData, ExptTyp, HdrExp, NbrOpt, DteOpt, SepOpt, _ShiftIDs, chkPause15.Checked And chkPause15.Visible) Then
            Dim FileToSave As New QuavitoSaveData
            Dim QuavitoFile As String = String.Empty
            Dim RefFile As String = String.Empty
            Dim TripFile As String = String.Empty
            Dim CsvFile As String = String.Empty

            ' A path ending in a backslash is a folder, so a name is generated with a
            ' yyyy_MM_dd_HH_mm_ss timestamp. The backslashes make the underscores literal.
            ' ExptQuavito gets a pair of names ending in _SHT and _TRP, with the prefix chosen by
            ' chkPrgExcel.
            If quavitoTxtFile.Text.EndsWith("\") Then
                Select Case ExptTyp
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptRAW
                        QuavitoFile = quavitoTxtFile.Text & cFlePreRaw & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".TXT"
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptCsvTCom, QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptCsvTCom2
                        QuavitoFile = quavitoTxtFile.Text & cFlePreTC & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".CSV"
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptQuavito
                        If chkPrgExcel.Checked Then
                            QuavitoFile = quavitoTxtFile.Text & cFlePreExcel & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & "_SHT.CSV"
                            TripFile = quavitoTxtFile.Text & cFlePreExcel & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & "_TRP.CSV"
                        Else
                            QuavitoFile = quavitoTxtFile.Text & cFlePreRaw & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & "_SHT.CSV"
                            TripFile = quavitoTxtFile.Text & cFlePreRaw & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & "_TRP.CSV"
                        End If
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptQuavitoExcel
                        ' This type is given the folder itself, and BlobMFCopyExt2 receives that
                        ' path.
                        QuavitoFile = quavitoTxtFile.Text
                End Select

                ' The text now holds the real target, so the view button and the next export use
                ' it.
                quavitoTxtFile.Text = QuavitoFile
            Else
                ' For an explicit path, an empty folder part falls back to the subfolder of the
                ' kind, and an empty name gets a timestamped default.
                Dim FleName As String = Path.GetFileName(quavitoTxtFile.Text)
                Dim FlePath As String = Path.GetDirectoryName(quavitoTxtFile.Text)
                Select Case ExptTyp
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptRAW
                        If String.IsNullOrEmpty(FlePath) Then
                            FlePath = _GtwAcc.DirExptOutCSV & cExpDirRaw
                        Else
                            FlePath &= "\"
                        End If
                        If String.IsNullOrEmpty(FleName) Then
                            FleName = cFlePreRaw & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".TXT"
                        End If
                        QuavitoFile = String.Concat(FlePath, FleName)
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptCsvTCom, QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptCsvTCom2
                        If String.IsNullOrEmpty(FlePath) Then
                            FlePath = _GtwAcc.DirExptOutCSV & cExpDirTC
                        Else
                            FlePath &= "\"
                        End If
                        If String.IsNullOrEmpty(FleName) Then
                            FleName = cFlePreTC & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".CSV"
                        End If
                        QuavitoFile = String.Concat(FlePath, FleName)
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptQuavito
                        If String.IsNullOrEmpty(FlePath) Then
                            FlePath = _GtwAcc.DirExptOutCSV & cExpDirUniv
                        Else
                            FlePath &= "\"
                        End If
                        If chkPrgExcel.Checked = False Then
                            If String.IsNullOrEmpty(FleName) Then
                                FleName = cFlePreUniv & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".CSV"
                            End If
                        Else
                            If String.IsNullOrEmpty(FleName) Then
                                FleName = cFlePreExcel & Now.ToString("yyyy\_MM\_dd\_HH\_mm\_ss") & ".CSV"
                            End If
                        End If
                        QuavitoFile = String.Concat(FlePath, FleName)
                        Dim CsvExt As String = Path.GetExtension(FleName)
                        ' A name without an extension gets ".CSV" for the _sht/_trp names built
                        ' below.
                        If String.IsNullOrEmpty(CsvExt) Then
                            CsvExt = ".CSV"
                        End If
                        If Not FleName.ToLower.EndsWith("_sht") Then
                            QuavitoFile = String.Concat(FlePath, FleName, "_sht", CsvExt)
                        Else
                            QuavitoFile = quavitoTxtFile.Text
                        End If
                        If Not RefFile.ToLower.EndsWith("_trp") Then
                            TripFile = String.Concat(FlePath, FleName, "_trp", CsvExt)
                        Else
                            TripFile = quavitoTxtFile.Text
                        End If
                    Case QuavitoS13DTC.QuavitoExptDataCsv.QuavitoExptQuavitoExcel
                        If String.IsNullOrEmpty(FlePath) Then
                            QuavitoFile = String.Concat(_GtwAcc.DirExptOutCSV, cExpDirUniv)
                        Else
                            QuavitoFile = QuavitoFile & "\"
                        End If
                End Select
                quavitoTxtFile.Text = QuavitoFile
            End If

            ' ResultDataType, compared case-insensitively, decides how the blob in Result reaches
            ' disk. The two single-file types are moved to QuavitoFile. "CSVdataQuavito" is split
            ' into QuavitoFile and TripFile. "CSVdataQuavito2Ext" gets only QuavitoFile and
            ' reports errors through AddErrMsg. Any other type shows an error.
            With _GtwAcc
                Select Case .ResultDataType.ToLower
                    Case "BLOB!Dex2RowSet".ToLower, "BLOB!CSVdataTC".ToLower
                        If _GtwAcc.BlobMove(_GtwAcc.Result, QuavitoFile) Then
                            btnExpView.Enabled = True
                        Else
                            btnExpView.Enabled = False
                            Dim ErrMessage As String = "Die Datei " & vbCrLf & vbCrLf _
                            & QuavitoFile & vbCrLf & vbCrLf & "konnte nicht aus dem BLOB kopiert werden"
                            Call QuavitoMsgBox.ShowHint(Me, ErrMessage, "Fehler beim Kopieren", ucQuavitoMsg.SymbolMode.MBError)
                        End If
                    Case "BLOB!CSVdataQuavito".ToLower
                        Dim LstFiles As New Microsoft.VisualBasic.Collection
                        LstFiles.Add(QuavitoFile)
                        LstFiles.Add(TripFile)
                        ' Code page 1252 is used only when chkPrgExcel is checked. Every other
                        ' kind reaching this case, CcQuavitoCheck7 included, writes UTF-8.
                        Dim UseEncDef As Encoding = Encoding.GetEncoding(1252)
                        Dim UseEncCSV As Encoding = Encoding.GetEncoding(1252)
                        If Not chkPrgExcel.Checked Then
                            UseEncCSV = Encoding.UTF8
                            UseEncDef = Encoding.UTF8
                        End If
                        If _GtwAcc.BlobMFCopy(_GtwAcc.Result, LstFiles, True, UseEncDef, UseEncCSV) Then
                            btnExpView.Enabled = True
                            ' The blob is deleted only after a successful multi-file copy.
                            ' BlobMove is not followed by a delete here.
                            _GtwAcc.BlobDelete(_GtwAcc.Result)
                        Else
                            ' Both target paths are listed because the result does not say which
                            ' of the two files failed.
                            Dim ErrMessage As String = String.Concat _
                            ("Eine der Dateien  " & vbCrLf & vbCrLf, QuavitoFile, vbCrLf, TripFile, vbCrLf & vbCrLf _
                            , "konnte nicht aus dem Multi-BLOB kopiert werden")
                            Call QuavitoMsgBox.ShowHint(Me, ErrMessage, "Multi-BLOB-Fehler", ucQuavitoMsg.SymbolMode.MBError)
                            btnExpView.Enabled = False
                        End If
                    Case "BLOB!CSVdataQuavito2Ext".ToLower
                        Dim AddErrMsg As String = String.Empty
                        Dim UseEncDef As Encoding = Encoding.GetEncoding(1252)
                        Dim UseEncCSV As Encoding = Encoding.GetEncoding(1252)
                        If Not chkPrgExcel.Checked Then
                            UseEncCSV = Encoding.UTF8
                            UseEncDef = Encoding.UTF8
                        End If
                        If _GtwAcc.BlobMFCopyExt2(_GtwAcc.Result, QuavitoFile, True, UseEncDef, UseEncCSV, AddErrMsg) Then
                            btnExpView.Enabled = True
                            _GtwAcc.BlobDelete(_GtwAcc.Result)
                        Else
                            ' The gateway's own error text is placed under a fixed heading before
                            ' it is shown.
                            AddErrMsg = "Beim Schreiben der Daten traten folgende Fehler auf:" & vbCrLf & vbCrLf & AddErrMsg
                            Call QuavitoMsgBox.ShowHint(Me, AddErrMsg, "Multi-BLOB-Fehler", ucQuavitoMsg.SymbolMode.MBError)
                            btnExpView.Enabled = False
                            Return
                        End If
                    Case Else
                        Dim ErrMessage As String = "Es wurde der hier nicht verarbeitbare Datentyp" & vbCrLf & vbCrLf _
                        & Chr(34) & _GtwAcc.ResultDataType & Chr(34) & vbCrLf & vbCrLf & "gefunden."
                        Call QuavitoMsgBox.ShowHint(Me, ErrMessage, "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.MBError)
                        btnExpView.Enabled = False
                        Return
                End Select
            End With
        End If
    End Sub

    Private Sub btnExpView_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExpView.Click
        HandleBtnExpView()
    End Sub
    Private Sub btnExpView_QuavitoEnterPressed(ByVal Sender As Object, ByRef e As System.Windows.Forms.KeyEventArgs) Handles btnExpView.QuavitoEnterPressed
        HandleBtnExpView()
    End Sub

    ''' <summary>
    ''' Opens the current file: .txt files in Notepad, other files through Process.Start, which uses
    ''' the program associated with the extension. A base name ending in _sht or _trp, in any case,
    ''' also yields its partner in the same folder with the same extension. For example,
    ''' "C:\O\X_SHT.CSV" yields "C:\O\X_TRP.CSV". Nothing happens if the file does not exist.
    ''' </summary>
    Private Sub HandleBtnExpView()
        Try
            Dim FleName1 As String = String.Empty
            Dim FleName2 As String = String.Empty
            Dim FleFullName As String = FleName1
            Dim ustrPos As Integer = 0
            Dim ErrMessage As String

            If New FileInfo(quavitoTxtFile.Text).Exists Then
                FleName1 = Path.GetFileNameWithoutExtension(quavitoTxtFile.Text)
                FleFullName = Path.GetFullPath(quavitoTxtFile.Text)
                ustrPos = FleFullName.LastIndexOf("\")
                If FleName1.ToLower.EndsWith("_sht") Then
                    ' The last four characters, the suffix, are removed, and the partner suffix is
                    ' appended in upper case.
                    FleName2 = FleFullName.Substring(0, ustrPos + 1) & FleName1.Substring(0, FleName1.Length - 4) & "_TRP" & Path.GetExtension(quavitoTxtFile.Text)
                End If
                If FleName1.ToLower.EndsWith("_trp") Then
                    FleName2 = FleFullName.Substring(0, ustrPos + 1) & FleName1.Substring(0, FleName1.Length - 4) & "_SHT" & Path.GetExtension(quavitoTxtFile.Text)
                End If

                Try
                    ' A failure to start a viewer shows a hint instead of ending the method, so
                    ' the partner file is still tried.
                    If quavitoTxtFile.Text.ToLower.EndsWith(".txt") Then
                        System.Diagnostics.Process.Start("Notepad.exe", quavitoTxtFile.Text)
                    Else
                        System.Diagnostics.Process.Start(quavitoTxtFile.Text)
                    End If
                Catch ex As Exception
                    ErrMessage = "Die Datei kann nicht geöffnet werden." & vbCrLf & _
                    "Installieren Sie ein geeignetes Leseprogramm"
                    Call QuavitoMsgBox.ShowHint(Me, ErrMessage, "Anzeigefehler", ucQuavitoMsg.SymbolMode.MBHint)
                End Try
                ' When no partner name was built, FileInfo on "" throws, and the outer Catch ends
                ' the method quietly after the main file has been opened.
                If New FileInfo(FleName2).Exists Then
                    Try
                        If FleName2.ToLower.EndsWith(".txt") Then
                            System.Diagnostics.Process.Start("Notepad.exe", FleName2)
                        Else
                            System.Diagnostics.Process.Start(FleName2)
                        End If
                    Catch ex As Exception
                        ErrMessage = "Die Datei kann nicht geöffnet werden." & vbCrLf & _
                        "Installieren Sie ein geeignetes Leseprogramm"
                        Call QuavitoMsgBox.ShowHint(Me, ErrMessage, "Anzeigefehler", ucQuavitoMsg.SymbolMode.MBHint)
                    End Try
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Makes the three date boxes behave as one choice that cannot be emptied. Unchecking the only
    ''' checked box re-checks it, and checking one clears the other two. HandleBtnExp maps Allg, DE
    ''' and Eng to DteOpt 2, 1 and 0.
    ''' </summary>
    Private Sub DateOpt_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkFmtDteDE.QuavitoCheckChanged, chkFmtDteEng.QuavitoCheckChanged, chkFmtDteAllg.QuavitoCheckChanged
        If _Intern Then Exit Sub
        Dim ChangedObject As ccQuavitoCheck = DirectCast(Sender, ccQuavitoCheck)
        _Intern = True
        If (chkFmtDteDE.Checked Or chkFmtDteAllg.Checked Or chkFmtDteEng.Checked) = False Then
            ChangedObject.Checked = True
        Else
            Select Case True
                Case Sender.Equals(chkFmtDteDE)
                    chkFmtDteAllg.Checked = False
                    chkFmtDteEng.Checked = False

                Case Sender.Equals(chkFmtDteEng)
                    chkFmtDteAllg.Checked = False
                    chkFmtDteDE.Checked = False

                Case Sender.Equals(chkFmtDteAllg)
                    chkFmtDteEng.Checked = False
                    chkFmtDteDE.Checked = False
            End Select
        End If
        _Intern = False
    End Sub

    ''' <summary>
    ''' Applies the same one-of-three rule to the separator. K, S and T become ",", ";" and a tab in
    ''' HandleBtnExp.
    ''' </summary>
    Private Sub SepOpt_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkFmtSepS.QuavitoCheckChanged, chkFmtSepK.QuavitoCheckChanged, chkFmtSepT.QuavitoCheckChanged
        If _Intern Then Exit Sub
        Dim ChangedObject As ccQuavitoCheck = DirectCast(Sender, ccQuavitoCheck)
        _Intern = True

        If (chkFmtSepK.Checked Or chkFmtSepS.Checked Or chkFmtSepT.Checked) = False Then
            ChangedObject.Checked = True
        Else
            Select Case True
                Case Sender.Equals(chkFmtSepS)
                    chkFmtSepK.Checked = False
                    chkFmtSepT.Checked = False
                Case Sender.Equals(chkFmtSepT)
                    chkFmtSepK.Checked = False
                    chkFmtSepS.Checked = False
                Case Sender.Equals(chkFmtSepK)
                    chkFmtSepT.Checked = False
                    chkFmtSepS.Checked = False
            End Select
        End If
        _Intern = False
    End Sub
    ''' <summary>
    ''' Keeps exactly one of the two number boxes checked. The changed box decides, and its partner
    ''' is set to the opposite.
    ''' </summary>
    Private Sub chkFmtNbrDE_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkFmtNbrDE.QuavitoCheckChanged, chkFmtNbrEng.QuavitoCheckChanged
        If _Intern Then Exit Sub
        Dim ChangedObject As ccQuavitoCheck = DirectCast(Sender, ccQuavitoCheck)
        _Intern = True
        If (chkFmtNbrDE.Checked Or chkFmtNbrEng.Checked) = False Then
            ChangedObject.Checked = True
        Else
            If Sender.Equals(chkFmtNbrDE) Then
                chkFmtNbrEng.Checked = Not chkFmtNbrDE.Checked
            Else
                chkFmtNbrDE.Checked = Not chkFmtNbrEng.Checked
            End If
        End If
        _Intern = False
    End Sub

    Private Sub chkPrgTCom2_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkPrgTCom2.QuavitoCheckChanged
        ' The warning appears whenever a change leaves both chkPrgTCom2 and chkPause15 checked. It
        ' only informs and changes no option. The handler below shows the same text when
        ' chkPause15 is changed last.
        If chkPrgTCom2.Checked And chkPause15.Checked Then
            Dim InfDlgText As String = "Der Einsatz dieser Option bewirkt, daß auch" & vbCrLf _
            & "Pausen mit weniger als 15 Min. Länge, die auch " & vbCrLf _
            & "am Schichtbeginn oder -ende liegen können," & vbCrLf _
            & "exportiert werden und die somit nicht den" & vbCrLf _
            & "geseztlichen Vorgaben entsprechen!" & vbCrLf & vbCrLf _
            & "Wenn Sie diese Option nutzen müssen Sie oder" & vbCrLf _
            & "die weiterverarbeitenden Programme selbst sicher-" & vbCrLf _
            & "stellen, daß in der weiteren Verarbeitung die jeweils" & vbCrLf _
            & "geltenden gesetzlichen Regelungen eingehalten werden!"

            QuavitoMsgBox.ShowHint(Me, InfDlgText, "WICHTIGER HINWEIS!", ucQuavitoMsg.SymbolMode.MBWarning)
        End If
    End Sub

    Private Sub chkPause15_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkPause15.QuavitoCheckChanged
        ' This is the counterpart of the chkPrgTCom2 handler, so the warning appears whichever of
        ' the two boxes is checked second.
        If chkPause15.Checked And chkPrgTCom2.Checked Then
            Dim InfDlgText As String = "Der Einsatz dieser Option bewirkt, daß auch" & vbCrLf _
            & "Pausen mit weniger als 15 Min. Länge, die auch " & vbCrLf _
            & "am Schichtbeginn oder -ende liegen können," & vbCrLf _
            & "exportiert werden und die somit nicht den" & vbCrLf _
            & "geseztlichen Vorgaben entsprechen!" & vbCrLf & vbCrLf _
            & "Wenn Sie diese Option nutzen müssen Sie oder" & vbCrLf _
            & "die weiterverarbeitenden Programme selbst sicher-" & vbCrLf _
            & "stellen, daß in der weiteren Verarbeitung die jeweils" & vbCrLf _
            & "geltenden gesetzlichen Regelungen eingehalten werden!"

            QuavitoMsgBox.ShowHint(Me, InfDlgText, "WICHTIGER HINWEIS!", ucQuavitoMsg.SymbolMode.MBWarning)
        End If
    End Sub
End Class
