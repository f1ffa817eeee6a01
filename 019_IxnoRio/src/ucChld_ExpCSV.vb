' Drives one export row made of a path text box, a file picker, an export button and a show
' button. The value set through QuavitoMode decides which filters the picker offers, whether
' export asks for confirmation before raising QuavitoGenExp, and how the show button opens the
' result: Notepad for CSV, or the file's associated program for PDF. The picker's DisplayMode is
' shared state. Load sets SaveFile, GetFileName sets OpenFile, and the mode 2 picker click sets
' OpenFolder, so each code path sets it again before showing the dialog. GetFileName is the common
' dialog step behind the text box double-click, the show button and the picker click.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.Gui.ucFileFolderDlg
''' <summary>
''' Panel for a single export. QuavitoMode selects the behaviour: 1 CSV, 2 PDF, 3 no show or folder
''' action, 4 PDF without a confirmation prompt.
''' </summary>
Public Class ucChld_ExpCSV

#Region " EventHandler "

    ''' <summary>
    ''' Raised only by the export button, either after a Yes in modes 1 to 3 or at once in mode 4.
    ''' It carries plain EventArgs with no data.
    ''' </summary>
    Friend Event QuavitoGenExp(ByVal Sender As Object, ByVal e As System.EventArgs)

#End Region

#Region " Member "
    Private FileHandler As New QuavitoSaveData
    ''' <summary>
    ''' Defaults to 0, which no Select Case handles, so until QuavitoMode is set the export, show
    ''' and picker actions all do nothing.
    ''' </summary>
    Private _ExptMode As Integer = 0
    ''' <summary>
    ''' In modes 2 and 4 the show button prefers this path over the text box, and fills it from the
    ''' text box when it is empty.
    ''' </summary>
    Private _LastFile As String = String.Empty
    Private _ByShow As Boolean = False
#End Region

#Region " Properties "

    Friend Property QuavitoExportTitle() As String
        Get
            Return Me.quavitoLbl.Text
        End Get
        Set(ByVal value As String)
            Me.quavitoLbl.Text = value
        End Set
    End Property

    Friend Property QuavitoMode() As Integer
        Get
            Return _ExptMode
        End Get
        Set(ByVal value As Integer)
            _ExptMode = value
            Select Case _ExptMode
                Case 1 'CSV
                    _LastFile = String.Empty
                    With ucFleSel
                        .Filter = "CSV-Dateien (*.CSV)|*.CSV|Textdateien (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
                        .FilterIndex = 1
                        .DefaultExt = "CSV"
                    End With
                ' Unlike the other branches, this one keeps _LastFile. Set the mode before
                ' QuavitoLastFile, because switching to any other mode clears the file.
                Case 2 'PDF
                    'mit = zuweisung kann nicht zugewiesen werden!! Microsoft FW Bug ...
                    With ucFleSel
                        .Filter = "PDF-Dateien (*.PDF)|*.PDF|Alle Dateien (*.*)|*.*"
                        .FilterIndex = 1
                        .DefaultExt = "PDF"
                    End With
                ' Modes 3 and 4 and any other value land here. Mode 4 still gets PDF filters
                ' later, because GetFileName sets them itself for modes 2 and 4.
                Case Else 'unknown
                    _LastFile = String.Empty
                    With ucFleSel
                        .Filter = "CSV-Dateien (*.CSV)|*.CSV|Textdateien (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
                        .FilterIndex = 1
                        .DefaultExt = "CSV"
                    End With
            End Select
        End Set
    End Property

    Friend Property QuavitoLastFile() As String
        Get
            Return _LastFile
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns Nothing into an empty string before Trim, so
            ' the field never holds Nothing and surrounding spaces are dropped.
            _LastFile = (String.Empty + value).Trim
        End Set
    End Property


#End Region

#Region " Public Methods "

#End Region


#Region " Private Stuff "

    Private Sub ucChld_ExpCSV_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The show button starts disabled, and the TextChanged handler enables it once the text
        ' names an existing file.
        Me.quavitoBtnShow.Enabled = False
        With Me.ucFleSel
            ' Starts as a save dialog with no existence checks, so a new export name can be typed.
            ' Later dialog calls replace DisplayMode.
            .DisplayMode = QuavitoFileFolderDlgMode.SaveFile
            .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
            .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
            .Filter = "CSV-Dateien (*.CSV)|*.CSV|Textdateien (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
            .FilterIndex = 1
            .DefaultExt = "CSV"
            .AddExtention = True
            .CheckFileExists = False
            .CheckPathExists = False
        End With
    End Sub

#Region " objects "

    Private Sub quavitoTxtFile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoTxtFile.DoubleClick
        ' GetFileName returns the current text on Cancel, so a cancelled dialog leaves the box
        ' unchanged.
        Me.quavitoTxtFile.Text = GetFileName()
    End Sub

    Private Sub quavitoTxtFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoTxtFile.TextChanged
        Try
            ' FileInfo throws for an empty or malformed path, and the catch turns that into a
            ' disabled button, so only an existing file enables showing.
            Me.quavitoBtnShow.Enabled = New IO.FileInfo(Me.quavitoTxtFile.Text).Exists
        Catch ex As Exception
            Me.quavitoBtnShow.Enabled = False
        End Try
    End Sub

    Private Sub quavitoBtnExp_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnExp.QuavitoCtrlEvent
        Dim hint As String = "Das Exportieren von Daten bedeutet gleichzeitig einen Schichtabschluß!" & vbNewLine & _
               "Abgeschlossene Schichten können nicht weiter bearbeitet werden, es können" & vbNewLine & _
               "nach Abschluß auch keine Zu- und Abschreibungen mehr vorgenommen werden." & vbNewLine & vbNewLine & _
               "DER SCHICHTABSCHLUSS KANN NICHT MEHR RÜCKGÄNGIG GEMACHT WERDEN!" & vbNewLine & vbNewLine & _
               "Wollen Sie dennoch die Daten exportieren?"

        ' Modes 1 to 3 show the same warning that the export cannot be undone and raise the event
        ' only on Yes. Mode 4 skips the prompt.
        Select Case Me._ExptMode
            Case 1 'CSV
                If QuavitoMsgBox.ShowYesNo(Me, hint, "!!!  -> Sicherheitsabfrage <- !!!", ucQuavitoMsg.SymbolMode.Questionmark) = MsgBoxResult.Yes Then
                    RaiseEvent QuavitoGenExp(Me, New EventArgs)
                Else
                    'Do nothing
                End If
            Case 2 'PDF Report
                If QuavitoMsgBox.ShowYesNo(Me, hint, "!!! -> Sicherheitsabfrage <- !!!", ucQuavitoMsg.SymbolMode.Questionmark) = MsgBoxResult.Yes Then
                    RaiseEvent QuavitoGenExp(Me, New EventArgs)
                Else
                    'Do nothing
                End If
            Case 3 'Result
                If QuavitoMsgBox.ShowYesNo(Me, hint, "!!!  -> Sicherheitsabfrage <- !!!", ucQuavitoMsg.SymbolMode.Questionmark) = MsgBoxResult.Yes Then
                    RaiseEvent QuavitoGenExp(Me, New EventArgs)
                Else
                End If
            Case 4 'Sugar
                RaiseEvent QuavitoGenExp(Me, New EventArgs)
        End Select

    End Sub

    Private Sub quavitoBtnShow_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnShow.QuavitoCtrlEvent
        Try
            Dim tmpFile As String = String.Empty
            Select Case _ExptMode
                Case 1 '
                    ' Errors in this branch are swallowed by the inner catch, so in mode 1 the
                    ' outer error hint never appears.
                    Try
                        ' Notepad gets the typed path when that file exists, otherwise whatever
                        ' the dialog returns. When the typed folder exists, the dialog starts
                        ' there.
                        With New IO.FileInfo(Me.quavitoTxtFile.Text)
                            If Not .Exists Then
                                If .Directory.Exists Then
                                    'Anklicken als Ordner und Datei nur als Name
                                    Me.ucFleSel.InitialDirectory = .DirectoryName
                                    tmpFile = Me.GetFileName()
                                Else
                                    'Datei nicht vorhanden
                                    tmpFile = Me.GetFileName()
                                End If
                            Else
                                'Direkt erreichbar
                                tmpFile = Me.quavitoTxtFile.Text
                            End If
                        End With
                        System.Diagnostics.Process.Start("Notepad.exe", tmpFile)
                    Catch ex As Exception
                    End Try
                Case 2, 4
                    'es könnte auch sein daß der Report über tmxsaveData auf disk geschrieben wurde und dann kein neuer Generierungsvorgang erfolgt
                    If String.IsNullOrEmpty(_LastFile) Then _LastFile = Me.quavitoTxtFile.Text
                    With New IO.FileInfo(_LastFile)
                        If .Exists Then
                            ' Starting a bare path opens it with its associated program. If no
                            ' program can open it, the exception reaches the outer catch, which
                            ' shows the install hint.
                            System.Diagnostics.Process.Start(_LastFile)
                        Else
                            If .Directory.Exists Then
                                Me.ucFleSel.InitialDirectory = .DirectoryName
                            End If
                            ' On Cancel this starts the text box path, and an empty result throws
                            ' into the outer catch.
                            tmpFile = Me.GetFileName()
                            System.Diagnostics.Process.Start(tmpFile)
                        End If
                    End With
                Case 3
                    'nothing 
            End Select
        Catch ex As Exception
            QuavitoMsgBox.ShowHint(Me, "Die Datei kann nicht geöffnet werden." & vbNewLine & "Installieren Sie ein geeignetes Leseprogramm", "Anzeigefehler", ucQuavitoMsg.SymbolMode.Error_)
        End Try
    End Sub

    Private Function GetFileName() As String
        Dim tmp As String = String.Empty
        ' Forces an open-file dialog every time, since the mode 2 picker click may have left it in
        ' folder mode.
        ucFleSel.DisplayMode = QuavitoFileFolderDlgMode.OpenFile
        With Me.ucFleSel
            If _ExptMode = 2 OrElse _ExptMode = 4 Then 'PDF, Pause
                .Filter = "PDF-Dateien (*.PDF)|*.PDF|Alle Dateien (*.*)|*.*"
                .FilterIndex = 1
                .DefaultExt = "PDF"
            Else
                .Filter = "CSV-Dateien (*.CSV)|*.CSV|Textdateien (*.txt)|*.txt|Alle Dateien (*.*)|*.*"
                .FilterIndex = 1
                .DefaultExt = "CSV"
            End If
        End With
        Select Case ucFleSel.ShowDialog
            Case Windows.Forms.DialogResult.OK
                'Pausenzettel brauchbaren Filenamen anbieten
                tmp = Me.ucFleSel.FileName

                ' A name equal to its parent directory plus a backslash is a bare folder. For
                ' example, 'D:\Export\' gives 'D:\Export' plus '\', matches, and becomes
                ' 'D:\Export\Pausenzettel.PDF'. A drive root such as 'C:\' has no parent
                ' directory, so it does not match and stays unchanged.
                If _ExptMode = 4 Then
                    Try
                        If IO.Path.GetDirectoryName(tmp) & "\" = tmp Then tmp &= "Pausenzettel.PDF"
                    Catch ex As Exception
                    End Try
                End If
            Case Windows.Forms.DialogResult.Cancel
                ' Cancel returns the current text, so callers that assign the result back to the
                ' text box keep it. Any other dialog result yields an empty string.
                tmp = Me.quavitoTxtFile.Text
            Case Else
                tmp = String.Empty
        End Select
        Me.Refresh()
        Return tmp
    End Function

    Private Sub ucFleSel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ucFleSel.Click
        Try
            ' The outer catch swallows every error raised by a picker click.
            Select Case Me._ExptMode
                Case 1 'CSV
                    Try
                        With New IO.FileInfo(Me.quavitoTxtFile.Text)
                            ' FileInfo throws on empty or invalid text, and the inner catch lets
                            ' the dialog open anyway.
                            If .Directory.Exists Then Me.ucFleSel.InitialDirectory = .DirectoryName
                        End With
                    Catch ex As Exception
                    End Try
                    Me.quavitoTxtFile.Text = Me.GetFileName()
                Case 2 'Pflegerisch
                    ' Mode 2 picks a folder rather than a file, starting in the typed folder when
                    ' that folder exists.
                    If IO.Directory.Exists(Me.quavitoTxtFile.Text) Then Me.ucFleSel.InitialDirectory = IO.Path.GetFullPath(Me.quavitoTxtFile.Text)
                    Me.ucFleSel.DisplayMode = QuavitoFileFolderDlgMode.OpenFolder
                    If Me.ucFleSel.ShowDialog = Windows.Forms.DialogResult.OK Then
                        Dim tmp As String = Me.ucFleSel.SelectedPath
                        If Not String.IsNullOrEmpty(tmp) Then
                            ' A trailing backslash marks the value as a folder, so 'D:\Export'
                            ' becomes 'D:\Export\'. A cancelled folder dialog clears the text box
                            ' instead.
                            If Not tmp.EndsWith("\") Then tmp += "\"
                        End If
                        Me.quavitoTxtFile.Text = tmp
                    Else
                        Me.quavitoTxtFile.Text = String.Empty
                    End If
                Case 3 'Disabled
                    'Do Nothing
                Case 4 'Sugar
                    ' Starts in the typed folder when it exists, then relies on GetFileName, which
                    ' turns a bare folder choice into Pausenzettel.PDF.
                    If IO.Directory.Exists(Me.quavitoTxtFile.Text) Then Me.ucFleSel.InitialDirectory = IO.Path.GetFullPath(Me.quavitoTxtFile.Text)
                    Me.quavitoTxtFile.Text = Me.GetFileName()
            End Select
        Catch ex As Exception
        End Try
    End Sub

#End Region

#End Region

End Class
