' Starts the desktop client: it scans the command line for a switch, shows a splash form for at
' least five seconds while the network settings are read, then shows the main form modally with
' those settings attached. After the main form closes, the settings are written back and temporary
' files are deleted, whether or not an error occurred. Last, if the settings ask for an update, an
' external updater is launched with a restart request. Any exception that reaches an outer handler
' is shown in a message box rather than ending the process.
Option Strict On
Option Explicit On

Imports Weltenor.Common
Imports System.Windows.Forms

Module StartModule

    Sub Main(ByVal args As String())
        Dim quavitoNotIDE As Boolean = True
        Try
            Application.EnableVisualStyles()
            Dim arrCmdLineArgs() As String = Nothing
            Try
                ' Element 0 of this array is the executable path, so the loop compares the path as
                ' well as the real arguments.
                arrCmdLineArgs = System.Environment.GetCommandLineArgs
                For Each strTmp As String In arrCmdLineArgs
                    Dim strCmdLineArg As String = strTmp.ToLower.Trim
                    ' Arguments are trimmed and lower-cased, so "-N" also matches. It makes
                    ' quavitoNotIDE False, so the updater step shows a message instead of
                    ' launching.
                    If strCmdLineArg = "-n" Then
                        quavitoNotIDE = False
                    End If
                Next
            Catch ex As Exception
                'wär schön, aber da das nicht abgefangen wird, gibt es LL mit "not handled exception"
            End Try

            Dim m_QuavitoNwSettings As NwSettings = Nothing
            Try
                Dim startTime As Date = Now
                Dim scrn As New frmMoin2
                scrn.Show()
                scrn.Refresh()

                m_QuavitoNwSettings = New NwSettings
                ' A failed read is only reported. Startup goes on with whatever the settings
                ' object holds.
                If Not m_QuavitoNwSettings.ReadData() Then
                    If m_QuavitoNwSettings.HasException Then
                        MsgBox("Lesen nicht erfolgreich!" & vbNewLine & vbNewLine & vbNewLine & m_QuavitoNwSettings.GetExceptionMsg, MsgBoxStyle.Exclamation, "Lesen von Konfigurationsdaten")
                    Else
                        MsgBox("Lesen nicht erfolgreich. Kein Fehler zur Auswertung vorhanden!", MsgBoxStyle.Exclamation, "Lesen von Konfigurationsdaten")
                    End If
                End If

                m_QuavitoNwSettings.WriteLog("Start Client")

                Dim strStartParam As String = String.Empty
                Try
                    ' Index 1 is the first real argument. With no arguments the index is out of
                    ' range, and the handler falls back to an empty string. Concatenating with
                    ' String.Empty keeps Trim from being called on Nothing.
                    strStartParam = (String.Empty & Environment.GetCommandLineArgs(1)).Trim
                Catch ex As Exception
                    strStartParam = String.Empty
                End Try

                Dim frm As New frmHpt
                frm.QuavitoNwSettings = m_QuavitoNwSettings
                Dim diff As TimeSpan
                ' The wait is measured from startTime, which was taken before the settings were
                ' read. So if reading took 2 seconds, the splash stays for about 3 more. The loop
                ' exits once just over 5 seconds have passed, checking every 100 ms.
                Do
                    System.Threading.Thread.Sleep(100)
                    diff = Now.Subtract(startTime)
                Loop While diff.TotalSeconds <= 5
                scrn.Close()
                scrn = Nothing
                Dim sRes As Rectangle = Screen.PrimaryScreen.WorkingArea
                ' Or evaluates both tests, and either dimension being too small triggers the
                ' warning. For example, a 1280 x 680 working area fails on height alone.
                If sRes.Width < 1240 Or sRes.Height < 700 Then
                    MsgBox("ACHTUNG!" & vbNewLine &
                           "Die eingestellte Auflösung des Bildschirms enspricht nicht" & vbNewLine &
                           "den Minimalanforderungen dieser Anwendung. Derzeit eingestellte Auflösung:" & vbNewLine & vbNewLine &
                           sRes.Width.ToString & " x " & sRes.Height.ToString &
                           vbNewLine & vbNewLine &
                           "Benötigte Auflösung:" & vbNewLine & vbNewLine &
                           1240.ToString & " x " & 700.ToString &
                           vbNewLine & vbNewLine &
                           "Bitte stellen Sie die Auflösung um, damit Sie schnell und einfach alle Funktionen" & vbNewLine &
                           "nutzen können. Wenn Sie diese Einstellungen beibehalten, kann es zu Darstellungs-" & vbNewLine &
                           "fehlern kommen!", MsgBoxStyle.Exclamation, "Unzureichende Bildschirmauflösung!")
                    ' The form is placed flush with the top-right corner of the working area. With
                    ' a width of 1024, Left is 1024 minus the form's width.
                    frm.StartPosition = FormStartPosition.Manual
                    frm.Top = 0
                    frm.Left = sRes.Width - frm.Width
                Else
                    frm.StartPosition = FormStartPosition.CenterScreen
                End If
                ' ShowDialog blocks until the main form closes, so "Close Client" is logged only
                ' after the session ends.
                frm.ShowDialog()
                m_QuavitoNwSettings.WriteLog("Close Client")
                frm = Nothing
            Catch ex As Exception
                MsgBox("Diesen Fehler haben unsere ansonsten sehr kompententen Programmierer leider nicht abgefangen:" & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Dieser Absturz wird Ihnen präsentiert von WELTENOR...")
            Finally
                m_QuavitoNwSettings.WriteData()
                Try
                    Dim dpHandler As New QuavitoDataPathHandler
                    ' Errors from cleanup are swallowed, so a locked temp file cannot stop the
                    ' update step below.
                    dpHandler.DeleteTempFiles()
                Catch ex As Exception
                    'Nichts anzeigen
                End Try
            End Try
            ' This flag is checked only after the settings are saved and the main form is gone, so
            ' the updater starts once the client has finished.
            If m_QuavitoNwSettings.UpdateAndRestart Then
                If quavitoNotIDE Then
                    Process.Start("DorreNex.exe", "copyonly restart")
                Else
                    MsgBox("Kein Update-Manager, da IDE!" & vbNewLine & vbNewLine & _
                    "Commandline-Parameter ""-n"" gesetzt!", MsgBoxStyle.Information, "Test")
                End If
            End If
        Catch ex As Exception
            MsgBox("Diesen Fehler haben unsere ansonsten sehr kompententen Programmierer nicht abgefangen:" & vbNewLine & vbNewLine & ex.Message, MsgBoxStyle.Critical, "Dieser Absturz wird Ihnen präsentiert von WELTENOR...")
        End Try
    End Sub

End Module
