' Lets the user check entries in UcPSel2a1 and pick a month in UcMonSel1, then fetches one of
' three PDF reports through the shared QuavitoGateWayAccess and opens it with the viewer
' associated with PDF files. QuavitoInitControl has to run first: it stores the gateway, sets the
' month window of the selection list from the gateway's work year and disables the report buttons.
' Checking entries enables the buttons. Each button handler checks a right, resolves the month,
' builds the request, writes the returned PDF under DirPdfOutEmploy and starts the viewer.
' chkPause15 only feeds the work-time report and may show a warning.
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataExchange

Public Class ucFhrAuswUmsPrn
    ''' <summary>
    ''' Assigned only in QuavitoInitControl; the button handlers use it without a check, so
    ''' initialization must happen before any button can be clicked.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground

    End Sub

    Private _DrawIntern As Boolean = False   'Muss deklariert werden!

    ''' <summary>
    ''' Used by chkPause15's handler to decide whether the warning hint is due and to record when it
    ''' was shown.
    ''' </summary>
    Private _RegHdl As New QuavitoRegHdlAllg

    ''' <summary>
    ''' Returns True unless an exception escapes the outer Try. Failures while configuring UcPSel2a1
    ''' are caught by the inner Try, so the cursor is still reset and the buttons still disabled,
    ''' and the result stays True.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean

        Try

            QuavitoInitControl = True

            '--- Steuerparameter aufbereiten
            _GtwAcc = GtwAcc
            ' The report handlers assign OwnerControl again before every gateway request.
            _GtwAcc.OwnerControl = Me

            Me.Refresh()

            UcPSel2a1.Refresh()

            Try

                Me.Cursor = Cursors.WaitCursor

                UcPSel2a1.QuavitoWithCheckBoxes = True

                ' Current work year: the list reaches back to the current month, e.g. in May the
                ' past-month value is 5. Any other year, e.g. 2019: the reference date becomes 31
                ' Dec 2019 23:59:59, with 12 past and 0 future months, so the list covers exactly
                ' that year.
                If _GtwAcc.WorkYear = Now.Year Then

                    UcPSel2a1.QuavitoPastMonth = Now.Month

                Else

                    UcPSel2a1.QuavitoReferenceDate = New Date(_GtwAcc.WorkYear, 12, 31, 23, 59, 59)
                    UcPSel2a1.QuavitoPastMonth = 12
                    UcPSel2a1.QuavitoFutureMonth = 0

                End If

                ' Hidden for work years before 2018. Its Checked value is still passed to
                ' GetPdfOFPersArbZeitNw in those years.
                chkPause15.Visible = _GtwAcc.WorkYear >= 2018

                ' Called last, after the check-box and month-window properties have been assigned.
                UcPSel2a1.QuavitoInitControl(_GtwAcc, False, False, False)

            Catch ex As Exception
            End Try

            ' Outside the inner Try, so the wait cursor is cleared even when the list setup
            ' throws.
            Me.Cursor = Cursors.Default

            '--- Erst mal hier
            quavitoBtnDetail.Enabled = False
            ' These stay disabled until UcPSel2a1 reports at least one checked driver.
            ' quavitoBtnArbZt already starts disabled from the designer.
            quavitoBtnSum.Enabled = False

        Catch ex As Exception

            QuavitoInitControl = False

        End Try

    End Function

    ''' <summary>
    ''' Draws a 2-pixel border just inside the client area. The rectangle is inset by 1 pixel on
    ''' every side because the pen is centred on the line. Example: a 200x100 control gives a
    ''' rectangle at (1,1) of 198x98, so the stroke covers pixels 0 to 2 and stays visible.
    ''' </summary>
    Private Sub me_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint

        Try

            Dim myRect As Rectangle = Me.ClientRectangle
            Dim myPen As Pen

            myRect.X += 1
            myRect.Y += 1
            myRect.Height -= 2
            myRect.Width -= 2

            myPen = New Pen(quavitoGuiColors.CtrlBorder, 2.0!)
            Using myPen
                e.Graphics.DrawRectangle(myPen, myRect)
            End Using

        Catch ex As Exception
        Finally
            _DrawIntern = False
        End Try

    End Sub

    ''' <summary>
    ''' All three report buttons follow the checked count together: none checked disables them all,
    ''' one or more enables them all.
    ''' </summary>
    Private Sub UcPSel2a1_QuavitoCheckedChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles UcPSel2a1.QuavitoCheckedChanged
        If UcPSel2a1.QuavitoGetCheckedCount() < 1 Then
            quavitoBtnDetail.Enabled = False
            quavitoBtnSum.Enabled = False
            quavitoBtnArbZt.Enabled = False
        Else
            quavitoBtnDetail.Enabled = True
            quavitoBtnSum.Enabled = True
            quavitoBtnArbZt.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Month-total report. It needs the "Total" right and sends an empty selection string, so the
    ''' checked entries do not restrict this request.
    ''' </summary>
    Private Sub quavitoBtnSum_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoBtnSum.QuavitoCtrlEvent

        Dim mySel As Integer = 0  '--- Monatsauswahl
        Dim ePath As String = String.Empty
        Dim bOK As Boolean = False

        '--- Ggf. Rechte prüfen
        If Not _GtwAcc.HandleRight("FtClt\1.0\Drv\Ctrl\Total") Then Exit Sub

        '--- Auswahl Monat ermitteln
        If UcMonSel1.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            ' No selected row falls back to the current month. Otherwise row index 0 maps to 1
            ' (January). Rows past index 11 yield values above 12, which reach the gateway
            ' unchanged here.
            mySel = Now.Month
        Else
            mySel = UcMonSel1.lvwSel.DisplayedRows.SelectedIndex + 1
        End If

        Dim pathHdl As New QuavitoDataPathHandler(True)  'PDF wird ggf. überschrieben

        pathHdl.Owner = Me

        Try

            Me.Cursor = Cursors.WaitCursor

            '--- Prüfen, ob PDF erstellt werden kann
            If mySel > 0 Then 'Monat ausgewählt

                With _GtwAcc

                    .OwnerControl = Me
                    ' The PDF is saved only when the request succeeds and returns a result;
                    ' otherwise bOK stays False and no viewer starts.
                    If .GetPdfOFPersonalTotal2(mySel, "") Then

                        If .HasResult Then

                            ePath = _GtwAcc.DirPdfOutEmploy & "PersUmsGes_" & UcMonSel1.GetMonthName() & ".PDF"

                            ' Case-insensitive check of the result type. A "BLOB!PDF" result is
                            ' moved to the target path with BlobMove; any other result is written
                            ' through pathHdl. Either call sets bOK.
                            If CStr(.ResultDataType).ToLower.Equals("BLOB!PDF".ToLower) Then
                                bOK = .BlobMove(.Result, ePath)
                            Else
                                bOK = pathHdl.WriteFile(.Result, ePath)
                            End If

                        End If

                    End If

                End With

            End If

        Catch ex As Exception
        Finally
            ' Also runs when the request throws; bOK then keeps its last value, so the viewer
            ' starts only after a successful save.
            Me.Cursor = Cursors.Default
        End Try

        '--- Jetzt ggf. den FOP-2.0-Report anzeigen
        If bOK = True Then

            ' Process.Start on a file path opens it with the associated application. A failure is
            ' reported to the user with the full path instead of being thrown.
            Try

                '--- Progr zur Anzeige der PDF starten
                Process.Start(ePath)

                '--- Alles, was danach kommt spielt sich in einer anderen Anwendung ab!

            Catch ex As Exception

                '--- Allgemeinen Fehler verarbeiten
                Dim myMsg = "Die PDF-Datei" & vbNewLine & vbNewLine &
                            """" & ePath & """" & vbNewLine & vbNewLine &
                             "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " &
                             "oder es muß ein geeignetes Leseprogramm installiert werden!"


                QuavitoMsgBox.ShowError(Me, "Anzeigefehler", myMsg, "", Nothing, ucQuavitoMsg.SymbolMode.Error)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Per-entry report. It needs the "Shift" right and, unlike the total report, sends the checked
    ''' entries as a semicolon-separated list of their numeric values.
    ''' </summary>
    Private Sub quavitoBtnDetail_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoBtnDetail.QuavitoCtrlEvent

        Dim mySel As Integer = 0  '--- Monatsauswahl
        Dim ePath As String = String.Empty
        Dim bOK As Boolean = False

        '--- Ggf. Rechte prüfen
        If Not _GtwAcc.HandleRight("FtClt\1.0\Drv\Ctrl\Shift") Then Exit Sub

        '--- Auswahl Monat ermitteln
        If UcMonSel1.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            mySel = Now.Month
        Else
            mySel = UcMonSel1.lvwSel.DisplayedRows.SelectedIndex + 1
        End If

        Dim pathHdl As New QuavitoDataPathHandler(True)  'PDF wird ggf. überschrieben

        pathHdl.Owner = Me

        Try

            Me.Cursor = Cursors.WaitCursor

            '--- Alle (?) ausgewählten Fahrer aufbereiten
            Dim objSel As String = String.Empty
            Dim colItems As QuavitoSelectionItemCollection

            colItems = UcPSel2a1.QuavitoGetSelectedItems

            If Not colItems Is Nothing Then

                If colItems.Count > 0 Then
                    ' Example: values 17 and 42 give "17;42;", and the Substring below trims the
                    ' trailing separator to "17;42". With no items objSel stays empty and is sent
                    ' as is.
                    For Each Item As QuavitoSelectionItem In colItems
                        objSel &= Item.ValueNumeric.ToString & ";"
                    Next
                    objSel = objSel.Substring(0, objSel.Length - 1)
                End If

            End If


            '--- Jetzt den FOP-2.0-Report erstellen
            If mySel > 0 Then 'Monat ausgewählt

                With _GtwAcc

                    '--- Achtung!!! Hier "OwnerControl" neu zuweisen, weil es einen neuen Objekt gibt!!
                    .OwnerControl = Me
                    If .GetPdfOFPersonalSingle2(mySel, objSel) Then

                        If .HasResult Then

                            ' Same naming scheme as the total report, with a different prefix, so
                            ' each report type keeps its own file per month name.
                            ePath = _GtwAcc.DirPdfOutEmploy & "PersEinzelUms_" & UcMonSel1.GetMonthName() & ".PDF"

                            If CStr(.ResultDataType).ToLower.Equals("BLOB!PDF".ToLower) Then
                                bOK = .BlobMove(.Result, ePath)
                            Else
                                bOK = pathHdl.WriteFile(.Result, ePath)
                            End If

                        End If

                    End If

                End With

            End If

        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try

        '--- Jetzt ggf. den FOP-2.0-Report anzeigen
        If bOK = True Then

            Try

                '--- Progr zur Anzeige der PDF starten
                Process.Start(ePath)

                '--- Alles, was danach kommt spielt sich in einer anderen Anwendung ab!

            Catch ex As Exception

                '--- Allgemeinen Fehler verarbeiten
                Dim myMsg = "Die PDF-Datei" & vbNewLine & vbNewLine &
                            """" & ePath & """" & vbNewLine & vbNewLine &
                             "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " &
                             "oder es muß ein geeignetes Leseprogramm installiert werden!"


                QuavitoMsgBox.ShowError(Me, "Anzeigefehler", myMsg, "", Nothing, ucQuavitoMsg.SymbolMode.Error)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Work-time report. It needs the "Shift" right, refuses work years before 2015, accepts only
    ''' single months and passes chkPause15's state to the gateway.
    ''' </summary>
    Private Sub quavitoBtnArbZt_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoBtnArbZt.QuavitoCtrlEvent

        Dim mySel As Integer = 0  '--- Monatsauswahl
        Dim ePath As String = String.Empty
        Dim bOK As Boolean = False

        '--- Ggf. Rechte prüfen
        If Not _GtwAcc.HandleRight("FtClt\1.0\Drv\Ctrl\Shift") Then Exit Sub

        '--- Prüfen, ob AN ab 2015 verfügbar ist
        If _GtwAcc.WorkYear < 2015 Then
            QuavitoMsgBox.ShowHint(Me, "Diese Funktion ist erst ab dem Arbeitsjahr 2015 verfügbar!",
                                   "Funktion nicht verfügbar")
            Exit Sub
        End If

        '--- Auswahl Monat ermitteln
        If UcMonSel1.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            mySel = Now.Month
        Else
            mySel = UcMonSel1.lvwSel.DisplayedRows.SelectedIndex + 1
            ' Indices beyond the twelve month rows are periods. This report rejects them and moves
            ' focus back to the month selector so the user can choose a single month.
            If mySel > 12 Then
                QuavitoMsgBox.ShowHint(Me, "Für diese Funktion können nur Monate, jedoch keine Zeiträume ausgewählt werden",
                                       "Auswahl nicht zulässig")
                UcMonSel1.Focus()
                Exit Sub
            End If
        End If

        Dim pathHdl As New QuavitoDataPathHandler(True)  'PDF wird ggf. überschrieben

        pathHdl.Owner = Me

        Try

            Me.Cursor = Cursors.WaitCursor

            '--- Alle (?) ausgewählten Fahrer aufbereiten
            Dim objSel As String = String.Empty
            Dim colItems As QuavitoSelectionItemCollection

            colItems = UcPSel2a1.QuavitoGetSelectedItems

            If Not colItems Is Nothing Then

                If colItems.Count > 0 Then
                    For Each Item As QuavitoSelectionItem In colItems
                        objSel &= Item.ValueNumeric.ToString & ";"
                    Next
                    objSel = objSel.Substring(0, objSel.Length - 1)
                End If

            End If


            '--- Jetzt den FOP-2.0-Report erstellen
            If mySel > 0 Then 'Monat ausgewählt

                With _GtwAcc

                    '--- Achtung!!! Hier "OwnerControl" neu zuweisen, weil es einen neuen Objekt gibt!!
                    .OwnerControl = Me
                    ' The third argument comes from chkPause15.Checked, including years where the
                    ' box is hidden.
                    If .GetPdfOFPersArbZeitNw(mySel, objSel, chkPause15.Checked) Then

                        If .HasResult Then

                            ePath = _GtwAcc.DirPdfOutEmploy & "PersArbZtNw_" & UcMonSel1.GetMonthName() & ".PDF"

                            If CStr(.ResultDataType).ToLower.Equals("BLOB!PDF".ToLower) Then
                                bOK = .BlobMove(.Result, ePath)
                            Else
                                bOK = pathHdl.WriteFile(.Result, ePath)
                            End If

                        End If

                    End If

                End With

            End If

        Catch ex As Exception
        Finally
            Me.Cursor = Cursors.Default
        End Try

        '--- Jetzt ggf. den FOP-2.0-Report anzeigen
        If bOK = True Then

            Try

                '--- Progr zur Anzeige der PDF starten
                Process.Start(ePath)

                '--- Alles, was danach kommt spielt sich in einer anderen Anwendung ab!

            Catch ex As Exception

                '--- Allgemeinen Fehler verarbeiten
                Dim myMsg = "Die PDF-Datei" & vbNewLine & vbNewLine &
                            """" & ePath & """" & vbNewLine & vbNewLine &
                             "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " &
                             "oder es muß ein geeignetes Leseprogramm installiert werden!"


                QuavitoMsgBox.ShowError(Me, "Anzeigefehler", myMsg, "", Nothing, ucQuavitoMsg.SymbolMode.Error)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Keeps the month list as tall as the selection list. The repaint redraws the border at the
    ''' new size, because the border rectangle depends on the client area.
    ''' </summary>
    Private Sub ucFhrAuswUmsPrn_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        UcMonSel1.QuavitoSetListHeight(UcPSel2a1.QuavitoListHeight)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' The warning label follows the check state. When the box is checked, _RegHdl decides whether
    ''' the hint is due; after it is shown, the current time is stored in BestAZN.
    ''' </summary>
    Private Sub chkPause15_QuavitoCheckChanged(Sender As Object, e As EventArgs) Handles chkPause15.QuavitoCheckChanged
        lblWarnPause.Visible = chkPause15.Checked
        If chkPause15.Checked Then
            If _RegHdl.ZeigeWarnung(QuavitoRegHdlAllg.QuavitoEnumWarnAusw.ArbeitszeitNW) Then
                Dim myMsg = "Bitte beachten Sie bei Verwendung" & vbNewLine &
                            "dieser Option unbedingt die eingeblendeten" & vbNewLine &
                            "Hinweise!"
                QuavitoMsgBox.ShowHint(Me, myMsg, "Wichtiger Hinweis!", ucQuavitoMsg.SymbolMode.Exclamation)
                _RegHdl.BestAZN = Now
            End If
        End If
    End Sub

End Class
