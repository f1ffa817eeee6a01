' Exports one month of data for a chosen booking date into a CSV or text file. TmxInitControl must
' run first: it stores the gateway access object, fills the inputs from the settings held in
' _QuavariaExpReg and preselects the previous month. The file selector button and a double click
' on the path box both go through GetFileName. On export the inputs are written back into
' _QuavariaExpReg and the target file is checked and, if allowed, deleted. The gateway is then
' asked for the data, and the returned blob is moved to the target path.
Option Strict On
Option Explicit On

Imports System
Imports System.IO
Imports Microsoft.VisualBasic
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor
Imports TmxBase01
Imports TmxBase01.TmxBase01Enums
Imports TmxBase01.TmxBgThd
Imports TmxGlobalDTC
Public Class ucChld_ExpLxwQuavaria


#Region "Membervariablen & zugehöriger Code"

    Private _Intern As Boolean = False

    Private _LastFile As String = String.Empty
    Private _WorkDir As String = String.Empty

    ''' <summary>
    ''' Set only by TmxInitControl. btnExport_Click uses it without a null check, so a click before
    ''' initialisation throws, and that handler's outer Catch silently absorbs the exception.
    ''' </summary>
    Private _GtwAcc As TmxGateWayAccess = Nothing

    ''' <summary>
    ''' Holds the export settings. TmxInitControl reads them into the inputs, and each export click
    ''' overwrites them from the inputs.
    ''' </summary>
    Private _QuavariaExpReg As TmxRegHdlKasse = New TmxRegHdlKasse

#End Region

#Region "Initialisierungs-Code"
    ''' <summary>
    ''' Returns True when all inputs were initialised and False if any step threw. A failure part
    ''' way through leaves the controls only partly filled. Also registers this control as the
    ''' gateway's owner.
    ''' </summary>
    Friend Function TmxInitControl(ByVal GtwAcc As TmxGateWayAccess) As Boolean

        ' Code zur Initialisierung des Steuerelements, Logon erfolgreich, Zugriff auf die benötigten Daten ist vorhanden
        Try
            _GtwAcc = GtwAcc : _GtwAcc.OwnerControl = Me
            ctrlMonSel.QuavitoOnlyMonth = True
            txtDteBDat.WorkYear = _GtwAcc.WorkYear

            With _QuavariaExpReg
                txtBtext.Text = .BuchText
                txtNumKasse.Value = .KontoKasse
                txtNumUstErm.Value = .KontoEinnErm
                txtNumUstOhne.Value = .KontoEinnOhne
                txtNumUstVoll.Value = .KontoEinnVoll
                chkKopfz.Checked = .KopfZeilen
                chkDatUeber.Checked = .ExpDatUeberschr
                tmxTxtFile.Text = .ExportDatei
                txtDteBDat.Value = Now.Date
                txtDteBDat.Format = "dd/MM/yyyy"

            End With
            ' Vorauswahl Monat, falls z.B. Juni, wird für den Monat Mai geladen, falls Januar der letzte Monat des Vorjahres
            If (Now.Month - 2) < 0 Then
                ctrlMonSel.lvwSel.SelectedIndex = 12 + Now.Month - 2
            Else
                ctrlMonSel.lvwSel.SelectedIndex = Now.Month - 2
            End If

            txtNumKasse.Focus()
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
#End Region

    ''' <summary>
    ''' Returns the chosen path on OK. On Cancel it returns the current path text, so the box stays
    ''' unchanged. Any other dialog result gives an empty string. The path and file existence checks
    ''' are switched off so that a new export file name can be entered.
    ''' </summary>
    Private Function GetFileName() As String

        Dim FName As String = String.Empty

        With Me.ucFleSel
            .DisplayMode = Gui.ucFileFolderDlg.QuavitoFileFolderDlgMode.GetFile
            .CheckPathExists = False
            .CheckFileExists = False
            .DefaultExt = ".CSV"
            .Filter = "Excel/Lexware CSV-Dateien (*.CSV)" & "|*.CSV" & _
                "|Textdateien (*.TXT)|*.TXT" & _
                "|Alle Dateien (*.*)|*.*"

            ' FilterIndex is 1-based, so 1 makes the CSV filter the one shown first.
            .FilterIndex = 1
            Select Case .ShowDialog()
                Case Windows.Forms.DialogResult.OK

                    FName = .FileName
                Case Windows.Forms.DialogResult.Cancel

                    FName = Me.tmxTxtFile.Text
                Case Else

                    FName = String.Empty

            End Select

        End With
        Me.Refresh()
        Return FName

    End Function

    ''' <summary>
    ''' Before the dialog opens, sets its start folder to the folder of the current path if that
    ''' folder exists. If the path cannot be parsed, the inner Catch absorbs the error and only this
    ''' step is skipped.
    ''' </summary>
    Private Sub ucFleSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ucFleSel.Click
        Try
            Try
                Dim FInfo As New FileInfo(Me.tmxTxtFile.Text)

                If FInfo.Directory.Exists Then Me.ucFleSel.InitialDirectory = FInfo.DirectoryName
                FInfo = Nothing
            Catch ex As Exception

            End Try
            Me.tmxTxtFile.Text = GetFileName()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the selector button but leaves the dialog's start folder as it is.
    ''' </summary>
    Private Sub tmxTxtFile_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tmxTxtFile.DoubleClick

        Me.tmxTxtFile.Text = GetFileName()

    End Sub

    ''' <summary>
    ''' Any exception anywhere in this handler is absorbed by the outer Catch, and no message is
    ''' shown.
    ''' </summary>
    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click
        Try
            Dim BlobMoved As Boolean = False
            Dim MldTxt As String = String.Empty
            Dim ExportFile As FileInfo = Nothing

            ' Prüfen, ob eventl. nicht 2018
            If _GtwAcc.WorkYear < 2018 Then
                TmxMsgBox.ShowHint("Diese Funktion können Sie erst ab dem" & vbCrLf & _
                                   "Arbeitsjahr" & vbCrLf & vbCrLf & _
                                   "        2018" & vbCrLf & vbCrLf & _
                                   "nutzen." & vbCrLf & vbCrLf & _
                                   "Die Verarbeitung wird jetzt abgebrochen ...", "Verarbeitungshinweis!")
                Return
            End If

            ' The entered values are stored in _QuavariaExpReg before any file check, so they are kept
            ' even when one of the checks below aborts the export.
            With _QuavariaExpReg
                .KontoEinnErm = Me.txtNumUstErm.Value
                .KontoEinnOhne = Me.txtNumUstOhne.Value
                .KontoEinnVoll = Me.txtNumUstVoll.Value
                .KontoKasse = Me.txtNumKasse.Value
                .KopfZeilen = Me.chkKopfz.Checked
                .BuchText = Me.txtBtext.Text
                .ExportDatei = Me.tmxTxtFile.Text
                .ExpDatUeberschr = Me.chkDatUeber.Checked
                .MitKorrekturen = Me.chkMitKorr.Checked
            End With

            ExportFile = Nothing
            Try
                ' The FileInfo constructor throws on a path it cannot parse. The Catch turns that
                ' into Nothing, so the hint below is shown instead of an error.
                ExportFile = New FileInfo(Me.tmxTxtFile.Text)
            Catch ex As Exception
                ExportFile = Nothing
            End Try
            ' Prüfen, ob die angegebene Datei vorhanden ist und wenn ja, ob sie überschrieben werden soll
            If ExportFile Is Nothing Then
                TmxMsgBox.ShowHint("Es wurde keine gültige Zieldatei angegeben," & vbCrLf & _
                                   "die Verarbeitung wird abgebrochen!", "Verarbeitungshinweis")
                Return
            End If

            ' With the overwrite box checked, an existing file is deleted. Otherwise the export
            ' stops and the file is left untouched.
            If ExportFile.Exists Then
                If Me.chkDatUeber.Checked Then
                    ' Error-Handler, falls Datei existiert und nicht gelöscht werden kann
                    Try
                        ' A failed delete is not reported here. The Exists check after Refresh
                        ' detects it instead.
                        ExportFile.Delete()
                    Catch ex As Exception

                    End Try

                    ' FileInfo caches its state, so Refresh is needed for Exists to reflect
                    ' whether the delete really removed the file.
                    ExportFile.Refresh()
                    If ExportFile.Exists Then
                        TmxMsgBox.ShowHint("Die angegebene Datei existiert bereits, ein Versuch" & vbCrLf & _
                                         "die Datei zu löschen ist fehlgeschlagen." & vbCrLf & _
                                         "Bitte schließen Sie alle Programme die im Augenblick" & vbCrLf & _
                                         "auf diese Datei zugreifen oder geben Sie einen anderen" & vbCrLf & _
                                         "Dateinamen an und versuchen Sie es erneut.", "Verarbeitungshinweis")
                        Return

                    End If
                Else
                    TmxMsgBox.ShowHint("Die angegebene Datei existiert bereits und" & vbCrLf & _
                                       "darf laut Ihren Vorgaben nicht überschrieben" & vbCrLf & _
                                       "werden." & vbCrLf & vbCrLf & _
                                       "Die Verarbeitung wird jetzt abgebrochen!", "Verarbeitungshinweis")
                    Return

                End If

            End If
            ' Exportroutine starten

            If Not _GtwAcc.GetShiftExportKasse1( _
                                (Me.ctrlMonSel.lvwSel.SelectedIndex + 1), _
                                Me.txtDteBDat.Value, _
                                1, _
                                Me.chkMitKorr.Checked) Then

                ' Shown when the gateway call returns False. The month it was asked for is the
                ' list index plus 1, so index 4 requests month 5.
                TmxMsgBox.ShowError("Datenzugriffsfehler", _
                    "Die angeforderten Daten konnten nicht" & vbCrLf & _
                    "vom Server abgerufen werden", "", Nothing)
            Else
                ' Prüfen, welche Daten anstehen und entsprechend verfahren
                Dim gwa As TmxGateWayAccess = _GtwAcc
                ' Both sides are lowercased, so the type string matches in any casing.
                Select Case gwa.ResultDataType.ToLower
                    Case "BLOB!KassenExport".ToLower

                        ' Datei aus dem BLOB kopieren:
                        BlobMoved = gwa.BlobMove(CType(gwa.Result, String), Me.tmxTxtFile.Text)

                        ' On success no message is shown. The file is simply present at the chosen
                        ' path.
                        If BlobMoved Then
                            ' Kopier- bzw. Speicheraktion war erfolgreich, der Anwender kann über die Existenz der Datei entscheiden
                        Else
                            ' Blob konnte nicht kopiert werden
                            MldTxt = _
                                "Die Datei " & vbCrLf & vbCrLf & _
                                """" & Me.tmxTxtFile.Text & """" & vbCrLf & vbCrLf & _
                                "konnte nicht aus dem BLOB kopiert werden"
                            TmxMsgBox.ShowHint(Me, MldTxt, "Fehler beim Kopieren", _
                                               ucTmxMsg.SymbolMode.Warning)
                        End If
                    ' Any other result type is reported by name, and no file is written.
                    Case Else
                        MldTxt = _
                                "Es wurde der hier nicht verarbeitbare Datentyp" & vbCrLf & vbCrLf & _
                                """" & gwa.ResultDataType & """" & vbCrLf & vbCrLf & _
                                "gefunden."
                        TmxMsgBox.ShowHint(Me, MldTxt, "Verarbeitungsfehler", _
                                           ucTmxMsg.SymbolMode.Warning)
                End Select
            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
