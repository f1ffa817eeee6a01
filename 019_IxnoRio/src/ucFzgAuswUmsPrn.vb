' Hosts a checkbox list of items (FzgSel) and a month list (MonSel), and turns button clicks into
' queries on a shared gateway object. TmxInitControl has to run first: it stores the gateway,
' initializes the checkbox list and disables the buttons that depend on the selection. The
' checked-changed handler enables those buttons whenever at least one item is checked. Each button
' handler checks a right, derives a month from the month list and joins the checked items' numeric
' values into a semicolon list. It then calls a gateway query and either writes the result to a
' PDF file that is opened afterwards, or shows it in a modal frmEmptKmSht dialog.
Imports Weltenor.Common
Imports Weltenor.Common.Gui

''' <summary>
''' Exceptions inside the button handlers are caught and dropped without a message. The user sees an
''' error box only when opening an already saved file fails.
''' </summary>
Public Class ucFzgAuswUmsPrn
    ''' <summary>
    ''' Gateway used by every handler. It is assigned only in TmxInitControl, and the handlers
    ''' dereference it without a null check, so TmxInitControl must be called before any button can
    ''' fire.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess
    Private _DrawIntern As Boolean = False

    ''' <summary>
    ''' The background is assigned after InitializeComponent, so the color from tmxGuiColors takes
    ''' precedence over anything the designer code set.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        MyBase.BackColor = tmxGuiColors.CtrlWindowBackground
    End Sub

    ''' <summary>
    ''' Draws a 2-pixel frame around the control on every repaint.
    ''' </summary>
    Private Sub me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Dim srcRect As Rectangle

            ' Shrinks the client rectangle by one pixel on each side, so a 200 x 100 client area
            ' gives the rectangle (1, 1, 198, 98). The 2-pixel pen is centred on that outline,
            ' which keeps the stroke within the client area.
            srcRect = Me.ClientRectangle
            srcRect.X += 1
            srcRect.Y += 1
            srcRect.Height -= 2
            srcRect.Width -= 2
            Using pn As New Pen(tmxGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(pn, srcRect)
            End Using

        Catch ex As Exception

        Finally
            _DrawIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' Returns True unless an exception escapes the outer Try. Failures inside FzgSel
    ''' initialization are swallowed by the inner Try and still yield True. Also registers this
    ''' control as the gateway's OwnerControl.
    ''' </summary>
    Friend Function TmxInitControl(ByVal GtwAcc As TmxGateWayAccess) As Boolean
        Try
            TmxInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            ' Both controls are repainted before the list initialization starts under the wait
            ' cursor.
            Me.Refresh()
            FzgSel.Refresh()

            Try
                Me.Cursor = Cursors.WaitCursor
                ' Checkboxes are switched on before the list is initialized, because the enabled
                ' state of the buttons below is driven by the checked count.
                FzgSel.QuavitoWithCheckBoxes = True
                FzgSel.QuavitoInitControl(_GtwAcc, False, False, False)
            Catch ex As Exception
            End Try
            ' Reset outside the inner Try, so the cursor returns to default even when the list
            ' initialization throws.
            Me.Cursor = Cursors.Default
            ' Every selection-based button starts disabled until FzgSel_TmxCheckedChanged sees a
            ' checked item. tmxBtnTag is enabled because its handler sends only the month.
            tmxBtnDetail.Enabled = False
            tmxBtnSum.Enabled = False
            tmxBtnEmptyKm.Enabled = False
            tmxBtnEmptyKmPDF.Enabled = False
            tmxBtnZwSht.Enabled = False
            tmxBtnZwShtPDF.Enabled = False

            tmxBtnTag.Enabled = True
        Catch ex As Exception
            TmxInitControl = False
        End Try
    End Function

    ''' <summary>
    ''' Enables or disables the six selection-based buttons together. A checked count of 0 disables
    ''' all of them, and 1 or more enables all of them.
    ''' </summary>
    Private Sub FzgSel_TmxCheckedChanged(ByVal Sender As Object, ByVal e As TmxCcListEventArgs) Handles FzgSel.QuavitoCheckedChanged
        Dim cnt As Boolean = FzgSel.QuavitoGetCheckedCount > 0
        tmxBtnSum.Enabled = cnt
        tmxBtnDetail.Enabled = cnt
        tmxBtnEmptyKm.Enabled = cnt
        tmxBtnEmptyKmPDF.Enabled = cnt
        tmxBtnZwSht.Enabled = cnt
        tmxBtnZwShtPDF.Enabled = cnt

        ' Stays enabled in both cases, since tmxBtnTag_TmxCtrlEvent does not use the selection.
        tmxBtnTag.Enabled = True
    End Sub

    ''' <summary>
    ''' Requests the per-item report for the checked items and the chosen month, saves it under
    ''' DirPdfOutCars and opens it.
    ''' </summary>
    Private Sub tmxBtnDetail_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnDetail.QuavitoCtrlEvent
        ' Without the right the click does nothing, and this check happens before the cursor or
        ' any query is touched.
        If Not _GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Shift") Then
            Exit Sub
        End If

        Dim Month As Integer = 0
        Dim filName As String = String.Empty

        ' Month list rows map to months by position: row index 0 gives 1 and index 4 gives 5. With
        ' no row selected (index -1) the current calendar month is used. Either branch gives at
        ' least 1, so the Month > 0 test below passes.
        If MonSel.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            Month = Now.Month
        Else
            Month = MonSel.lvwSel.DisplayedRows.SelectedIndex + 1
        End If
        Dim saved As Boolean = False
        ' Used for results written as byte arrays. The BlobMove path does not touch it.
        Dim iDataHandle As TmxDataPathHandler = New TmxDataPathHandler(True)
        iDataHandle.Owner = Me
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim fids As String = String.Empty
            ' Joins the checked items' numeric values with semicolons, so values 12, 7 and 30 give
            ' "12;7;30". The Substring drops the trailing separator. With nothing checked, fids
            ' stays empty and the empty string is sent.
            Dim Cars As DataAcc.DataExchange.TmxSelectionItemCollection = FzgSel.QuavitoGetSelectedItems()
            If Cars IsNot Nothing AndAlso Cars.Count > 0 Then
                For Each tmp As DataAcc.DataExchange.QuavitoSelectionItem In Cars
                    fids &= tmp.ValueNumeric.ToString & ";"
                Next
                fids = fids.Substring(0, fids.Length - 1)
            End If
            If Month > 0 Then
                With _GtwAcc
                    .OwnerControl = Me

                    ' The file name is built only when the query succeeds and reports a result.
                    ' Otherwise filName stays empty, saved stays False and nothing is opened.
                    If .GetPdfOFVehicleSingle2(Month, fids) Then
                        If .HasResult Then
                            ' The directory and the name are concatenated without inserting a
                            ' separator, so DirPdfOutCars has to end with one.
                            filName = _GtwAcc.DirPdfOutCars & "FzgUmsEinzel_" & MonSel.GetMonthName & ".PDF"
                            ' Both sides are lowered before comparing, so "blob!pdf" and
                            ' "BLOB!PDF" match alike.
                            If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                                ' 09.07.2012: neu
                                If TypeOf .Result Is Byte() Then
                                    saved = iDataHandle.WriteFile(CType(.Result, Byte()), filName)
                                Else
                                    saved = .BlobMove(.Result, filName)
                                End If
                                ' 09.07.2012: Ende neu
                            Else
                                ' Any other type is cast to a byte array. If Result is not one,
                                ' the cast throws, the Catch below drops it and saved stays False.
                                saved = iDataHandle.WriteFile(CType(.Result, Byte()), filName)
                            End If
                        End If
                    End If
                End With
            End If

        Catch ex As Exception

        Finally
            ' The cursor is reset even when the query, the cast or the write throws.
            Me.Cursor = Cursors.Default
        End Try

        ' Process.Start hands the path to the program associated with the file type. Any failure
        ' there is reported in a German error box that names the file.
        If saved Then
            Try
                System.Diagnostics.Process.Start(filName)
            Catch ex As Exception
                Dim emsg As String = "Die PDF-Datei" & vbNewLine & vbNewLine & """" & filName & """" & vbNewLine & vbNewLine & _
                "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " & _
                "oder es muß ein geeignetes Leseprogramm installiert werden!"
                TmxMsgBox.ShowError(Me, "Anzeigefehler", emsg, "", Nothing, ucTmxMsg.SymbolMode.ExclamationCircle)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Same flow as the detail button, but it requests the total report and saves it with the
    ''' prefix FzgUmsGes_. A BLOB!PDF result always goes through BlobMove here, without the byte
    ''' array branch.
    ''' </summary>
    Private Sub tmxBtnSum_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnSum.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\Total") Then
            Exit Sub
        End If

        Dim Month As Integer = 0
        Dim fileNam As String = String.Empty
        If MonSel.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            Month = Now.Month
        Else
            Month = MonSel.lvwSel.DisplayedRows.SelectedIndex + 1
        End If
        Dim saved As Boolean = False
        Dim iDataHandle As TmxDataPathHandler = New TmxDataPathHandler(True)
        iDataHandle.Owner = Me
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim fids As String = String.Empty
            Dim Cars As DataAcc.DataExchange.TmxSelectionItemCollection = FzgSel.QuavitoGetSelectedItems()
            If Cars IsNot Nothing AndAlso Cars.Count > 0 Then
                For Each tmp As DataAcc.DataExchange.QuavitoSelectionItem In Cars
                    fids &= tmp.ValueNumeric.ToString & ";"
                Next
                fids = fids.Substring(0, fids.Length - 1)
            End If
            If Month > 0 Then
                With _GtwAcc
                    .OwnerControl = Me

                    If .GetPdfOFVehicleTotal2(Month, fids) Then
                        If .HasResult Then
                            fileNam = _GtwAcc.DirPdfOutCars & "FzgUmsGes_" & MonSel.GetMonthName & ".PDF"
                            If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                                saved = .BlobMove(.Result, fileNam)
                            Else
                                saved = iDataHandle.WriteFile(CType(.Result, Byte()), fileNam)
                            End If
                        End If
                    End If
                End With
            End If

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

        If saved Then
            Try
                System.Diagnostics.Process.Start(fileNam)
            Catch ex As Exception
                Dim emsg As String = "Die PDF-Datei" & vbNewLine & vbNewLine & """" & fileNam & """" & vbNewLine & vbNewLine & _
                "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " & _
                "oder es muß ein geeignetes Leseprogramm installiert werden!"
                TmxMsgBox.ShowError(Me, "Anzeigefehler", emsg, "", Nothing, ucTmxMsg.SymbolMode.ExclamationCircle)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Day-turnover report: only the month is sent and no item list, which is why the selection
    ''' never disables this button. Every result, whatever its type, is cast to a byte array and
    ''' written with WriteFile.
    ''' </summary>
    Private Sub tmxBtnTag_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnTag.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Car\Ctrl\TurnOvDay") Then
            Exit Sub
        End If

        Dim Month As Integer = 0
        Dim filNam As String = String.Empty
        If MonSel.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            Month = Now.Month
        Else
            Month = MonSel.lvwSel.DisplayedRows.SelectedIndex + 1
        End If
        Dim saved As Boolean = False

        Dim iDataHandle As TmxDataPathHandler = New TmxDataPathHandler(True)
        iDataHandle.Owner = Me
        Try
            Me.Cursor = Cursors.WaitCursor

            If Month > 0 Then
                With _GtwAcc
                    .OwnerControl = Me

                    If .GetPdfOFVehicleDayTurnOver2(Month) Then
                        If .HasResult Then
                            filNam = _GtwAcc.DirPdfOutCars & "FzgTagesUms_" & MonSel.GetMonthName & ".PDF"
                            saved = iDataHandle.WriteFile(CType(.Result, Byte()), filNam)
                        End If
                    End If
                End With
            End If

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

        If saved Then
            Try
                System.Diagnostics.Process.Start(filNam)
            Catch ex As Exception
                Dim emsg As String = "Die PDF-Datei" & vbNewLine & vbNewLine & """" & filNam & """" & vbNewLine & vbNewLine & _
                "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " & _
                "oder es muß ein geeignetes Leseprogramm installiert werden!"
                TmxMsgBox.ShowError(Me, "Anzeigefehler", emsg, "", Nothing, ucTmxMsg.SymbolMode.ExclamationCircle)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Keeps the month list as tall as the item list. The repaint redraws the border for the new
    ''' client size.
    ''' </summary>
    Private Sub ucFzgAuswUmsPrn_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.SizeChanged
        MonSel.QuavitoSetListHeight(FzgSel.QuavitoListHeight)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Shows the result of GetFzgEmptyKmBtwnShifts in a modal dialog instead of a PDF. The query
    ''' gets the checked items, the month range and the minimum from tmxZwMinKm, and the final False
    ''' is the flag that the PDF variant sets to True.
    ''' </summary>
    Private Sub tmxBtnZwSht_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnZwSht.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Car\Chck\EmpKM") Then
            Exit Sub
        End If

        Dim Month As Integer = 0
        Dim filName As String = String.Empty
        If MonSel.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            Month = Now.Month
        Else
            Month = MonSel.lvwSel.DisplayedRows.SelectedIndex + 1
        End If
        Dim saved As Boolean = False
        Dim iDataHandle As TmxDataPathHandler = New TmxDataPathHandler(True)
        iDataHandle.Owner = Me
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim fids As String = String.Empty
            Dim dtFrom As DateTime
            Dim dtTill As DateTime

            Dim Cars As DataAcc.DataExchange.TmxSelectionItemCollection = FzgSel.QuavitoGetSelectedItems()
            If Cars IsNot Nothing AndAlso Cars.Count > 0 Then
                For Each tmp As DataAcc.DataExchange.QuavitoSelectionItem In Cars
                    fids &= tmp.ValueNumeric.ToString & ";"
                Next
                fids = fids.Substring(0, fids.Length - 1)
            End If

            If Month > 0 Then
                ' The query range is whatever GetTimeSpanBorders leaves in dtFrom and dtTill for
                ' the chosen month.
                Call GetTimeSpanBorders(Month, dtFrom, dtTill)

                With _GtwAcc
                    ' Unlike the PDF handlers, this one does not check HasResult, and the raw
                    ' Result goes straight to FillWithData.
                    If .GetFzgEmptyKmBtwnShifts(fids, dtFrom, dtTill, tmxZwMinKm.Value, False) Then
                        Dim dlg As frmEmptKmSht = New frmEmptKmSht()
                        With dlg
                            ' tmxBtnEmptyKm_TmxCtrlEvent opens the same form with
                            ' QuavitoCheckShifts False, so this flag is what separates the two
                            ' uses. The dialog also receives the gateway itself.
                            .QuavitoCheckShifts = True
                            .QuavitoGtwAcc = _GtwAcc
                            .FillWithData(_GtwAcc.Result)
                            .StartPosition = FormStartPosition.CenterParent
                            ' ShowDialog blocks until the dialog closes, so the wait cursor set
                            ' above stays on this control the whole time.
                            .ShowDialog(Me)
                        End With
                    End If
                End With
            End If

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub
    ''' <summary>
    ''' PDF counterpart of tmxBtnZwSht: the same query with the last argument True, stored as
    ''' FzgZwShtKm_ plus the month name and then opened. All four empty-kilometre buttons are
    ''' guarded by the same right path.
    ''' </summary>
    Private Sub tmxBtnZwShtPDF_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnZwShtPDF.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Car\Chck\EmpKM") Then
            Exit Sub
        End If

        Dim Month As Integer = 0
        Dim filName As String = String.Empty
        If MonSel.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            Month = Now.Month
        Else
            Month = MonSel.lvwSel.DisplayedRows.SelectedIndex + 1
        End If
        Dim saved As Boolean = False
        Dim iDataHandle As TmxDataPathHandler = New TmxDataPathHandler(True)
        iDataHandle.Owner = Me
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim fids As String = String.Empty
            Dim dtFrom As DateTime
            Dim dtTill As DateTime

            Dim Cars As DataAcc.DataExchange.TmxSelectionItemCollection = FzgSel.QuavitoGetSelectedItems()
            If Cars IsNot Nothing AndAlso Cars.Count > 0 Then
                For Each tmp As DataAcc.DataExchange.QuavitoSelectionItem In Cars
                    fids &= tmp.ValueNumeric.ToString & ";"
                Next
                fids = fids.Substring(0, fids.Length - 1)
            End If
            If Month > 0 Then
                Call GetTimeSpanBorders(Month, dtFrom, dtTill)
                With _GtwAcc
                    ' With the final True the result is expected as file content, and it is
                    ' handled like the other PDF results: BLOB!PDF through BlobMove, anything else
                    ' cast to bytes.
                    If .GetFzgEmptyKmBtwnShifts(fids, dtFrom, dtTill, tmxZwMinKm.Value, True) Then
                        If .HasResult Then
                            filName = _GtwAcc.DirPdfOutCars & "FzgZwShtKm_" & MonSel.GetMonthName & ".PDF"
                            If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                                saved = .BlobMove(.Result, filName)
                            Else
                                saved = iDataHandle.WriteFile(CType(.Result, Byte()), filName)
                            End If
                        End If
                    End If
                End With
            End If
        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

        If saved Then
            Try
                System.Diagnostics.Process.Start(filName)
            Catch ex As Exception
                Dim emsg As String = "Die PDF-Datei" & vbNewLine & vbNewLine & """" & filName & """" & vbNewLine & vbNewLine & _
                "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " & _
                "oder es muß ein geeignetes Leseprogramm installiert werden!"
                TmxMsgBox.ShowError(Me, "Anzeigefehler", emsg, "", Nothing, ucTmxMsg.SymbolMode.ExclamationCircle)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Modal-dialog view of GetFzgEmptyKmInShifts. Its minimum comes from tmxEmptyMinKm rather than
    ''' tmxZwMinKm.
    ''' </summary>
    Private Sub tmxBtnEmptyKm_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnEmptyKm.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Car\Chck\EmpKM") Then
            Exit Sub
        End If

        Dim Month As Integer = 0
        Dim filName As String = String.Empty
        If MonSel.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            Month = Now.Month
        Else
            Month = MonSel.lvwSel.DisplayedRows.SelectedIndex + 1
        End If
        Dim saved As Boolean = False
        Dim iDataHandle As TmxDataPathHandler = New TmxDataPathHandler(True)
        iDataHandle.Owner = Me
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim fids As String = String.Empty
            Dim dtFrom As DateTime
            Dim dtTill As DateTime

            Dim Cars As DataAcc.DataExchange.TmxSelectionItemCollection = FzgSel.QuavitoGetSelectedItems()
            If Cars IsNot Nothing AndAlso Cars.Count > 0 Then
                For Each tmp As DataAcc.DataExchange.QuavitoSelectionItem In Cars
                    fids &= tmp.ValueNumeric.ToString & ";"
                Next
                fids = fids.Substring(0, fids.Length - 1)
            End If

            If Month > 0 Then
                Call GetTimeSpanBorders(Month, dtFrom, dtTill)

                With _GtwAcc
                    ' As in the between-shifts dialog handler, a successful query opens the dialog
                    ' without a HasResult check.
                    If .GetFzgEmptyKmInShifts(fids, dtFrom, dtTill, tmxEmptyMinKm.Value, False) Then
                        Dim dlg As frmEmptKmSht = New frmEmptKmSht()
                        With dlg
                            .QuavitoCheckShifts = False
                            .QuavitoGtwAcc = _GtwAcc
                            .FillWithData(_GtwAcc.Result)
                            .StartPosition = FormStartPosition.CenterParent
                            .ShowDialog(Me)
                        End With
                    End If
                End With
            End If

        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' PDF counterpart of tmxBtnEmptyKm with the final argument True. The prefix FzgShtLeerKm_
    ''' keeps its file apart from the between-shifts file for the same month.
    ''' </summary>
    Private Sub tmxBtnEmptyKmPDF_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnEmptyKmPDF.QuavitoCtrlEvent
        If Not _GtwAcc.HandleRight("FtClt\1.0\Car\Chck\EmpKM") Then
            Exit Sub
        End If

        Dim Month As Integer = 0
        Dim filName As String = String.Empty
        If MonSel.lvwSel.DisplayedRows.SelectedIndex < 0 Then
            Month = Now.Month
        Else
            Month = MonSel.lvwSel.DisplayedRows.SelectedIndex + 1
        End If
        Dim saved As Boolean = False
        Dim iDataHandle As TmxDataPathHandler = New TmxDataPathHandler(True)
        iDataHandle.Owner = Me
        Try
            Me.Cursor = Cursors.WaitCursor

            Dim fids As String = String.Empty
            Dim dtFrom As DateTime
            Dim dtTill As DateTime

            Dim Cars As DataAcc.DataExchange.TmxSelectionItemCollection = FzgSel.QuavitoGetSelectedItems()
            If Cars IsNot Nothing AndAlso Cars.Count > 0 Then
                For Each tmp As DataAcc.DataExchange.QuavitoSelectionItem In Cars
                    fids &= tmp.ValueNumeric.ToString & ";"
                Next
                fids = fids.Substring(0, fids.Length - 1)
            End If

            If Month > 0 Then
                Call GetTimeSpanBorders(Month, dtFrom, dtTill)
                With _GtwAcc
                    ' Runs only after GetTimeSpanBorders has filled the range. A failed query
                    ' leaves saved False, so nothing is opened and no message appears.
                    If .GetFzgEmptyKmInShifts(fids, dtFrom, dtTill, tmxEmptyMinKm.Value, True) Then
                        If .HasResult Then
                            filName = _GtwAcc.DirPdfOutCars & "FzgShtLeerKm_" & MonSel.GetMonthName & ".PDF"
                            If .ResultDataType.ToLower.Equals("BLOB!PDF".ToLower) Then
                                saved = .BlobMove(.Result, filName)
                            Else
                                saved = iDataHandle.WriteFile(CType(.Result, Byte()), filName)
                            End If
                        End If
                    End If
                End With
            End If
        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

        If saved Then
            Try
                System.Diagnostics.Process.Start(filName)
            Catch ex As Exception
                Dim emsg As String = "Die PDF-Datei" & vbNewLine & vbNewLine & """" & filName & """" & vbNewLine & vbNewLine & _
                "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr vorhanden " & _
                "oder es muß ein geeignetes Leseprogramm installiert werden!"
                TmxMsgBox.ShowError(Me, "Anzeigefehler", emsg, "", Nothing, ucTmxMsg.SymbolMode.ExclamationCircle)
            End Try
        End If
    End Sub

End Class
