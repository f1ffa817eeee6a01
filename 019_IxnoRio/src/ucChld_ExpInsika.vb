' A user control that lets the user pick an export folder, leaves the export itself to its owner
' by raising events, and opens exported files for viewing. The folder text box is filled through
' GetPath, either by double-clicking it or by clicking the folder selector. Its TextChanged
' handler enables the show button only while the text names an existing directory. Both
' file-opening handlers start their dialog in that folder when it exists, then launch an external
' program with the chosen file name in quotes.
Imports System.IO
Imports Weltenor.Common.Gui

Partial Public Class ucChld_ExpInsika

    ''' <summary>
    ''' Builds the open-file dialogs for both viewing handlers from the extension and filter
    ''' arguments shown.
    ''' </summary>
    Private FileHandler As New QuavitoSaveData
    ''' <summary>Pfad zur Datei IVMExport.exe</summary>
    Private _IVMFile As String = String.Empty

#Region "Events"

    Friend Event QuavitoGenExp(ByVal Sender As Object, ByVal e As System.EventArgs)
    Friend Event QuavitoGenExpSeq(ByVal Sender As Object, ByVal e As System.EventArgs)

#End Region

    Private Sub ucChld_ExpCSV_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The show button stays off until the folder text names an existing directory, which the
        ' TextChanged handler checks.
        quavitoBtnShow.Enabled = False
        With ucFldSel
            ' The folder selector starts at the MyComputer special folder, both as its initial
            ' directory and as its preselected path.
            .DisplayMode = ucFileFolderDlg.QuavitoFileFolderDlgMode.fodFolderDirectories
            .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
            .SelectedPath = Environment.GetFolderPath(Environment.SpecialFolder.MyComputer)
        End With
    End Sub

    Private Sub quavitoTxtFile_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoTxtFile.DoubleClick
        quavitoTxtFile.Text = GetPath()
    End Sub

    Private Sub quavitoTxtFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoTxtFile.TextChanged
        Try
            ' DirectoryInfo throws on an empty or malformed path, so any exception leaves the
            ' button disabled instead of escaping the handler.
            quavitoBtnShow.Enabled = (New DirectoryInfo(quavitoTxtFile.Text)).Exists
        Catch ex As Exception
            quavitoBtnShow.Enabled = False
        End Try
    End Sub

    Private Sub quavitoBtnExp_EnabledChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles quavitoBtnExp.EnabledChanged
        ' The button's visual type follows its enabled state: Action while usable, ActionStatic
        ' while disabled.
        With DirectCast(sender, ccQuavitoButton)
            If .Enabled Then
                .QuavitoButtonType = QuavitoCciButtonTypes.Action
            Else
                .QuavitoButtonType = QuavitoCciButtonTypes.ActionStatic
            End If
        End With
    End Sub

    Private Sub quavitoBtnExp_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnExp.QuavitoCtrlEvent
        ' No export work happens here; whoever handles QuavitoGenExp does it, just as
        ' QuavitoGenExpSeq does for the sequence button below.
        RaiseEvent QuavitoGenExp(Me, New EventArgs)
    End Sub

    Private Sub btnSeqExp_Click(sender As Object, e As EventArgs) Handles btnSeqExp.Click
        RaiseEvent QuavitoGenExpSeq(Me, New EventArgs)
    End Sub

    Private Sub quavitoBtnShow_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnShow.QuavitoCtrlEvent
        Dim mFDialog As OpenFileDialog = FileHandler.InitOpenDialog("xml", "XML-Dateien (*.xml)|*.xml|Textdateien (*.txt)|*.txt|CSV-Dateien (*.CSV)|*.CSV|Alle Dateien (*.*)|*.*")
        Try
            ' A path check that throws only skips setting the start folder, and the dialog still
            ' opens.
            If New DirectoryInfo(quavitoTxtFile.Text).Exists Then
                mFDialog.InitialDirectory = quavitoTxtFile.Text
            End If
        Catch ex As Exception
        End Try
        Dim mDlgResult As DialogResult = mFDialog.ShowDialog(Me)
        If mDlgResult = System.Windows.Forms.DialogResult.OK Then
            Try
                If (New FileInfo(mFDialog.FileName)).Exists() Then
                    Try
                        ' The file name is wrapped in double quotes so that a path containing
                        ' spaces reaches Notepad as one argument.
                        System.Diagnostics.Process.Start("Notepad.exe", """" & mFDialog.FileName & """")
                    Catch z As Exception
                        ' A failure to start the process is shown as a warning hint rather than
                        ' passed to the caller.
                        QuavitoMsgBox.ShowHint(Me, "Die Datei kann nicht geöffnet werden." & Chr(13) & Chr(10) & "Installieren Sie ein geeignetes Leseprogramm", "Anzeigefehler", ucQuavitoMsg.SymbolMode.Warning)
                    End Try
                End If
            Catch ex As Exception
            End Try
        End If
        mFDialog = Nothing
    End Sub

    Private Sub quavitoBtnChk_Click(sender As Object, e As EventArgs) Handles quavitoBtnChk.Click
        Dim mFDialog As OpenFileDialog = FileHandler.InitOpenDialog("xml", "XML-Dateien (*.xml)|*.xml|Textdateien (*.txt)|*.txt|CSV-Dateien (*.CSV)|*.CSV|Alle Dateien (*.*)|*.*")
        Try
            If New DirectoryInfo(quavitoTxtFile.Text).Exists Then
                mFDialog.InitialDirectory = quavitoTxtFile.Text
            End If
        Catch ex As Exception
        End Try
        Dim mDlgResult As DialogResult = mFDialog.ShowDialog(Me)
        If mDlgResult = System.Windows.Forms.DialogResult.OK Then
            Try
                If (New FileInfo(mFDialog.FileName)).Exists() Then
                    Try
                        ' Same flow as the show button, but the quoted file goes to the program
                        ' whose path is held in _IVMFile instead of Notepad.
                        System.Diagnostics.Process.Start(_IVMFile, """" & mFDialog.FileName & """")
                    Catch z As Exception
                        QuavitoMsgBox.ShowHint(Me, "Die Datei kann nicht geöffnet werden." & Chr(13) & Chr(10) & "Installieren Sie ein geeignetes Leseprogramm", "Anzeigefehler", ucQuavitoMsg.SymbolMode.Warning)
                    End Try
                End If
            Catch ex As Exception
            End Try
        End If
        mFDialog = Nothing
    End Sub

    Private Function GetPath() As String
        Dim mRet As String = String.Empty
        ' Subtracting one maps OK (1) to case 0 and Cancel (2) to case 1; any other result clears
        ' the path.
        Select Case ucFldSel.ShowDialog - 1
            Case 0 '= System.Windows.Forms.DialogResult.OK
                mRet = ucFldSel.SelectedPath
                ' A trailing backslash is added, so C:\Export becomes C:\Export\, while an empty
                ' selection stays empty.
                If Not (mRet.EndsWith("\")) And mRet.Length > 0 Then
                    mRet = mRet & "\"
                End If
            Case 1 '= System.Windows.Forms.DialogResult.Cancel
                ' Cancel returns the current text, so the double-click and click handlers write
                ' back an unchanged value.
                mRet = quavitoTxtFile.Text
            Case Else
                mRet = String.Empty
        End Select
        Me.Refresh()
        Return mRet
    End Function

    Private Sub ucFldSel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ucFldSel.Click
        quavitoTxtFile.Text = GetPath()
    End Sub

End Class
