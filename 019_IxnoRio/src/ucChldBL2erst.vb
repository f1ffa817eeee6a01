' Lets the user pick a month of the gateway's work year, lists the persons the gateway returns for
' that month, and shows the shifts and stored pay values of the selected person so that chosen
' shifts can be sent for a gross pay statement. Control runs from QuavitoInitControl through the
' month label's TextChanged handler to FillList, then HandleSelDrvrRow, then FillShifts, which
' finally enables the preview button. The gateway field must be set by QuavitoInitControl before
' the month arrows, the shift query or the preview are used, because those paths dereference it
' without a check. The flag _IsIntern is raised around check marks changed by code, so that the
' shift check handler and the select-all and invert loops skip work they would otherwise repeat.
' The preview button builds the template data from the input fields, clips the period to the
' person's validity, and then handles the gateway's reply by its type.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.JSON.Api
Imports System.Windows.Forms
Imports Weltenor.Common

Public Class ucChldBL2erst
    ''' <summary>
    ''' Stays Nothing until QuavitoInitControl runs; the Load and TextChanged handlers test for
    ''' that, but the month arrows and the preview path read it directly.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess
    ''' <summary>
    ''' True only for the moment a check mark is set by code, so that the check-changed paths can
    ''' tell their own changes from user clicks.
    ''' </summary>
    Private _IsIntern As Boolean = False

    ''' <summary>
    ''' Starts at the number of the previous calendar month, e.g. 2 when the control is created in
    ''' March, or 12 in January. It is always combined with the gateway's WorkYear, not with the
    ''' year of that previous month.
    ''' </summary>
    Private _CrntMonth As Integer = Now.AddMonths(-1).Month
    ''' <summary>
    ''' Person row whose shifts are shown. FillList resets it to Nothing so that the next selection
    ''' counts as new and its shifts are queried again.
    ''' </summary>
    Private _CrntItem As BLA.TmxBlaPersSelItem = Nothing
    ''' <summary>
    ''' Stays True until the first person query has run; QuavitoInitControl uses it to force that
    ''' query when setting the label raised no TextChanged event.
    ''' </summary>
    Private _NoFirstCall As Boolean = True

    ''' <summary>
    ''' Used only by the short-pause checkbox, to decide whether its warning is shown and to record
    ''' when it was shown.
    ''' </summary>
    Private _RegHdl As New QuavitoRegHdlAllg

    Public Sub New()
        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Columns are built here once; InitLists skips any list that already has headers, so a
        ' second call adds nothing.
        Call InitLists()

        'Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub

    ''' <summary>
    ''' Stores the gateway and writes the month label. A changed label text raises TextChanged,
    ''' which loads the persons. Example: Load ran first without a gateway and wrote the current
    ''' year; if WorkYear is the same year the text does not change, no event fires, and the
    ''' explicit call below performs the first load. Returns False only if an exception occurs.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Dim RetVal As Boolean = True
        Try
            _GtwAcc = GtwAcc
            Me.Refresh()
            lblMonth.Text = MonthName(_CrntMonth, False) & " " & _GtwAcc.WorkYear.ToString
            Me.Refresh()

            ' When the text did change, the event handler has already cleared _NoFirstCall, so the
            ' persons are not loaded twice.
            If _NoFirstCall Then Call lblMonth_TextChanged(Nothing, Nothing)

            ' The checkbox is shown only for work years from 2018 on; its visibility also decides
            ' whether chkPause15_QuavitoCheckChanged can show its warning.
            chkPause15.Visible = (_GtwAcc.WorkYear >= 2018)
        Catch ex As Exception
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Writes a label even before a gateway exists, falling back to the current year. The data
    ''' panel and the preview button stay disabled until FillShifts has rows for a selected person.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Makes the whole control repaint when it is resized.
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        If Not _GtwAcc Is Nothing Then
            lblMonth.Text = MonthName(_CrntMonth, False) & " " & _GtwAcc.WorkYear.ToString
        Else
            lblMonth.Text = MonthName(_CrntMonth, False) & " " & Now.Year.ToString
        End If

        btnShowPrev.Enabled = False
        pnlData.Enabled = False
    End Sub

    ''' <summary>
    ''' Steps the month with wrap-around. For a past work year the range is 1 to 12, e.g. 12 up
    ''' gives 13 and then 1. For the current or a later year the range ends at today's month: in
    ''' May, 5 up gives 6 and then 1, and 1 down gives 0 and then 5. The arrows read _GtwAcc, so
    ''' QuavitoInitControl must have run.
    ''' </summary>
    Private Sub btnMonHdl_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMonAb.Click, btnMonAuf.Click
        Dim Arrow As ccQuavitoButton = DirectCast(sender, ccQuavitoButton)

        Select Case True
            Case Arrow.Equals(btnMonAb)
                _CrntMonth -= 1
                If Now.Year > _GtwAcc.WorkYear Then
                    If _CrntMonth < 1 Then
                        _CrntMonth = 12
                    End If
                Else
                    If _CrntMonth < 1 Then
                        _CrntMonth = Now.Month
                    End If
                End If
            Case Arrow.Equals(btnMonAuf)
                _CrntMonth += 1
                If Now.Year > _GtwAcc.WorkYear Then
                    If _CrntMonth > 12 Then
                        _CrntMonth = 1
                    End If
                Else
                    If _CrntMonth > Now.Month Then
                        _CrntMonth = 1
                    End If
                End If
        End Select

        ' Setting the text raises TextChanged and thereby reloads the persons. If the new text
        ' equals the old one, no event fires and nothing is reloaded.
        lblMonth.Text = MonthName(_CrntMonth, False) & " " & _GtwAcc.WorkYear.ToString
    End Sub

    ''' <summary>
    ''' Asks the gateway for the persons of the month. A Collection result fills the list. Any other
    ''' result is shown and the list is emptied. When the call fails, the result is shown and the
    ''' lists keep their old rows. A successful call without a result changes nothing.
    ''' </summary>
    Private Sub lblMonth_TextChanged(sender As Object, e As System.EventArgs) Handles lblMonth.TextChanged
        If Not _GtwAcc Is Nothing Then
            With _GtwAcc
                _NoFirstCall = False
                ' The gateway is read through both the With block and the field; both refer to the
                ' same object.
                If .GetBLhnPersSelectDALLAVEL(_CrntMonth, _GtwAcc.WorkYear) Then
                    If .HasResult Then
                        If TypeOf (.Result) Is Collection Then
                            Call FillList(DirectCast(.Result, Collection))
                        Else
                            _GtwAcc.ShowDallavelRes(Me, .Result)
                            Call FillList(New Collection)
                        End If
                    End If
                Else
                    _GtwAcc.ShowDallavelRes(Me, .Result)
                End If
            End With
        End If
    End Sub

#Region "Listen steuern"
    ''' <summary>
    ''' Defines the columns in the same order in which FillList and FillShifts add the cells. Index
    ''' 0 of the shift list is the only checkable column, and every selection test reads ListItem(0)
    ''' of a row.
    ''' </summary>
    Private Sub InitLists()
        With lvwDrvr
            If .Headers.Count < 1 Then
                Dim C As QuavitoCcListColumn = Nothing

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "PNr"
                    .ColumnWidth = 80
                    .ColumnChecked = False
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleCenter
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleRight
                    .Text = "Nr"
                End With
                .Headers.Add(C)

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "PNme"
                    .ColumnWidth = 200
                    .ColumnChecked = False
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleCenter
                    .RowAlignment = System.Drawing.ContentAlignment.TopLeft
                    .Text = "Fahrername"
                End With
                .Headers.Add(C)
            End If
        End With

        With lvwShft
            If .Headers.Count < 1 Then
                Dim C As QuavitoCcListColumn = Nothing

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "Von"
                    .ColumnWidth = 130
                    ' This check box is the shift selection used by CheckForPrevEnable, the
                    ' context menu and the preview button.
                    .ColumnChecked = True
                    .DataFormat = "dd/MM/ HH:mm"
                    .ColumnDataType = quavitoCciListDataTypes.cldtDateTime
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .Text = "Von"
                End With
                .Headers.Add(C)

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "bis"
                    .ColumnWidth = 110
                    .ColumnChecked = False
                    .DataFormat = "dd/MM/ HH:mm"
                    .ColumnDataType = quavitoCciListDataTypes.cldtDateTime
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .Text = "Bis"
                End With
                .Headers.Add(C)

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "Kennz"
                    .ColumnWidth = 120
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.cldtString
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .Text = "Kennz."
                End With
                .Headers.Add(C)

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "Konz"
                    .ColumnWidth = 70
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.cldtString
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
                    .Text = "Konz."
                End With
                .Headers.Add(C)

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "UmTax"
                    .ColumnWidth = 100
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.cldtDecimal
                    .DataFormat = "#,##0.00"
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleCenter
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleRight
                    .Text = "Ums. Tax."
                End With
                .Headers.Add(C)

                C = New QuavitoCcListColumn
                With C
                    .ColumnName = "UmGes"
                    .ColumnWidth = 100
                    .ColumnChecked = False
                    .ColumnDataType = quavitoCciListDataTypes.cldtDecimal
                    .DataFormat = "#,##0.00"
                    .HeaderAlignment = System.Drawing.ContentAlignment.MiddleCenter
                    .RowAlignment = System.Drawing.ContentAlignment.MiddleRight
                    .Text = "Ums. ges."
                End With
                .Headers.Add(C)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Rebuilds the person list from the gateway collection. Each row holds the person number and a
    ''' short name, and its Tag holds the item for HandleSelDrvrRow. Afterwards the first row is
    ''' selected and loaded, or the shift list is cleared when there are no rows.
    ''' </summary>
    Private Sub FillList(ByVal DataCol As Collection)
        Dim Li As QuavitoCcListItem = Nothing
        Dim Rw As QuavitoCcListRow = Nothing
        Dim Nme As String

        Try
            Rw = Nothing
            Li = Nothing

            lvwDrvr.Rows.Clear()
            Nme = String.Empty
            ' The typed loop variable casts each element. An element of another type throws, the
            ' empty Catch swallows the exception, and the rows added so far remain.
            For Each elem As BLA.TmxBlaPersSelItem In DataCol
                Rw = lvwDrvr.Rows.Add

                With Rw
                    .Add(elem.PersNr)
                    Nme = elem.Nachname
                    ' Builds "Surname, F." from the first letter of the first name. Example:
                    ' Nachname "Muster" and Vorname "Karl" give "Muster, K.". An empty first name
                    ' or the placeholder "???" leaves only the surname.
                    If elem.Vorname.Length > 0 And Not elem.Vorname = "???" Then
                        Nme &= ", " & elem.Vorname.Substring(0, 1) & "."
                    End If
                    .Add(Nme)
                End With

                Rw.Tag = elem
            Next
            ' Clearing the current item makes the following HandleSelDrvrRow treat the first row
            ' as a new person and query its shifts.
            _CrntItem = Nothing
        Catch ex As Exception

        End Try

        lvwDrvr.Refresh()
        ' Selecting by index does not go through the row-click handler, so the first row is loaded
        ' explicitly here.
        If lvwDrvr.Rows.Count > 0 Then
            lvwDrvr.SelectedIndex = 0
            Call HandleSelDrvrRow(lvwDrvr.SelectedRow)
            lvwDrvr.Refresh()
        Else
            Call FillShifts(New Collection) 'Nur leeren!
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the shift list and sets its check marks. An incomplete shift, or one whose duration
    ''' is more than 86399 seconds, is drawn in dark red and left unchecked. Every other shift
    ''' starts checked. Then the panel and the preview button are enabled only when a driver row is
    ''' selected and shifts exist.
    ''' </summary>
    Private Sub FillShifts(ByVal DataCol As Collection)
        Dim Li As QuavitoCcListItem = Nothing
        Dim Rw As QuavitoCcListRow = Nothing
        Dim Dbg As String

        Try
            Rw = Nothing
            Li = Nothing

            lvwShft.Rows.Clear()
            Dbg = String.Empty
            For Each elem As BLA.TmxBlaShiftItem In DataCol
                Rw = lvwShft.Rows.Add

                With Rw
                    .Add(elem.Start)
                    .Add(elem.Ende)
                    .Add(elem.Kennzeichen)
                    .Add(elem.KonzID)
                    .Add(elem.UmsatzTax)
                    .Add(elem.UmsatzTotal)

                    ' 86399 seconds is one second short of 24 hours. A shift from 06:00 to 06:00
                    ' on the next day has 86400 seconds and is flagged, while one lasting 23:59:59
                    ' passes. Math.Abs also flags an end lying more than a day before the start.
                    If elem.Unvollstdg Or Math.Abs(elem.Ende.Subtract(elem.Start).TotalSeconds) > 86399 Then
                        For I As Integer = 0 To .Count - 1
                            Li = .ListItem(I)
                            Li.FontColor = Drawing.Color.DarkRed
                            Li.UseStandardColor = False
                            Li = Nothing
                        Next
                    Else
                        .ListItem(0).Checked = True
                    End If
                End With

                Rw.Tag = elem
            Next
        Catch ex As Exception

        End Try

        lvwShft.Refresh()
        ' Both operands are evaluated, because And does not short-circuit.
        If Not lvwDrvr.SelectedRow Is Nothing And lvwShft.Rows.Count > 0 Then
            pnlData.Enabled = True
            btnShowPrev.Enabled = CheckForPrevEnable()
            btnShowPrev.Refresh()
        Else
            pnlData.Enabled = False
            btnShowPrev.Enabled = False
            btnShowPrev.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Keeps the preview button in step with the panel: a disabled panel always disables the
    ''' button, and an enabled one reruns the selection test.
    ''' </summary>
    Private Sub pnlData_EnabledChanged(sender As Object, e As System.EventArgs) Handles pnlData.EnabledChanged
        If Not pnlData.Enabled Then
            btnShowPrev.Enabled = False
        Else
            btnShowPrev.Enabled = CheckForPrevEnable()
        End If
        btnShowPrev.Refresh()
    End Sub

    ''' <summary>
    ''' Draws a dark gray frame 2 pixels wide, inset by one pixel so that the pen stays inside the
    ''' client area. Drawing errors are ignored.
    ''' </summary>
    Private Sub pnlData_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlData.Paint
        Try
            Dim P As Panel = DirectCast(sender, Panel)
            Dim R As Drawing.Rectangle = P.ClientRectangle

            R.X += 1 : R.Y += 1 : R.Width -= 2 : R.Height -= 2
            Using Pn As New Drawing.Pen(Drawing.Color.DarkGray, 2.0!)
                e.Graphics.DrawRectangle(Pn, R)
            End Using
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Clicking the row that is already selected requeries nothing, because HandleSelDrvrRow finds
    ''' the same item in _CrntItem.
    ''' </summary>
    Private Sub lvwDrvr_QuavitoRowClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwDrvr.QuavitoRowClicked
        Call HandleSelDrvrRow(e.Row)
    End Sub

    ''' <summary>
    ''' With ToMask True, copies the template values into the input controls. With ToMask False,
    ''' writes the controls back into Data, which is passed ByRef, after an optional DataCheck.
    ''' Returns False only when that check fails. A failure while loading shows a hint but still
    ''' returns True.
    ''' </summary>
    Private Function HndlMaskValues(ByRef Data As BLA.QuavitoBlaTmplData _
                                                             , ByVal ToMask As Boolean _
                                                             , ByVal CheckData As Boolean) As Boolean
        Dim RetVal As Boolean = True

        With Data
            If ToMask Then
                Try
                    txtDecStdLhn.Value = .StdLohn
                    chkUseProv.Checked = .ZhlgPerProv
                    txtDecProv.Value = .ProvisionPrz
                    chkProvNtt.Checked = .ZhlgProvNetto
                    chkUseArbWeg.Checked = .ArbWegNutzen
                    ' The commute time is kept in seconds and shown as a TimeSpan, e.g. 1800
                    ' becomes 00:30:00.
                    txtTmeArbWeg.Value = New TimeSpan(0, 0, .ArbWegSek)
                    chkUseMVA.Checked = .MvA
                    txtZuNacht.Value = .ZschlgNacht
                    txtZuNachPlus.Value = .ZschlgNachtErh
                    txtZuSonn.Value = .ZschlgSonntag
                    txtZuFeier.Value = .ZschlgFeiertag
                    txtZuWeihn.Value = .ZschlgWeihn
                    txtZuMax.Value = .MaxProzent
                    chkAddZuschl.Checked = .ZschlgAddieren
                    chkUseZuBegr.Checked = .ProzentNutzen
                    chkNacht2306.Checked = .Nacht2306
                    chkZuMin2.Checked = .NachtMin2Std

                    ' The short-pause box is set while the flag is raised.
                    _IsIntern = True
                    chkPause15.Checked = .KurzePause
                    _IsIntern = False
                Catch ex As Exception
                    QuavitoMsgBox.ShowHint(Me, "Ein oder mehrere Datenfelder konnten nicht eingelesen werden!", "Verarbeitungsfehler")
                End Try
            Else
                If CheckData Then
                    If Not DataCheck() Then
                        Return False
                    End If
                End If

                .StdLohn = txtDecStdLhn.Value
                .ZhlgPerProv = chkUseProv.Checked
                .ProvisionPrz = txtDecProv.Value
                .ZhlgProvNetto = chkProvNtt.Checked
                ' CInt rounds the seconds to the nearest whole number, rounding halves to the even
                ' neighbour, e.g. 90.5 seconds give 90.
                .ArbWegSek = CInt(txtTmeArbWeg.Value.TotalSeconds)
                .ArbWegNutzen = chkUseArbWeg.Checked
                .MvA = chkUseMVA.Checked
                .ZschlgNacht = txtZuNacht.Value
                .ZschlgNachtErh = txtZuNachPlus.Value
                .ZschlgSonntag = txtZuSonn.Value
                .ZschlgFeiertag = txtZuFeier.Value
                .ZschlgWeihn = txtZuWeihn.Value
                .ZschlgAddieren = chkAddZuschl.Checked
                .ProzentNutzen = chkUseZuBegr.Checked
                .MaxProzent = txtZuMax.Value
                .Nacht2306 = chkNacht2306.Checked
                .NachtMin2Std = chkZuMin2.Checked
                .KurzePause = chkPause15.Checked
            End If
        End With

        Return RetVal
    End Function

    Private Function DataCheck() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Lets the user check only valid shifts. Checking an incomplete or over-long shift is undone
    ''' under _IsIntern and explained in a stop message. The incomplete test comes first, so a shift
    ''' that is both incomplete and too long gets only the incomplete message. The preview button is
    ''' re-evaluated after every user change.
    ''' </summary>
    Private Sub lvwShft_QuavitoRowCheckedChanged(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwShft.QuavitoRowCheckedChanged
        Try
            If TypeOf (e.Row.Tag) Is BLA.TmxBlaShiftItem And Not _IsIntern Then
                With DirectCast(e.Row.Tag, BLA.TmxBlaShiftItem)
                    If .Unvollstdg And e.Row.ListItem(0).Checked Then
                        _IsIntern = True
                        e.Row.ListItem(0).Checked = False
                        _IsIntern = False
                        Dim Msg As String = "Dieser Schicht fehlt das Schichtende oder der Schichtbeginn." & _
                                            " Sie kann daher nicht zu einer Bruttolohnabrechnung herangezogen werden." & _
                                            Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                            "Bitte reparieren Sie zuerst die Schicht und erstellen Sie dann die Bruttolohnabrechnung."
                        QuavitoMsgBox.ShowHint(Me, Msg, "Schicht nicht vollständig", ucQuavitoMsg.SymbolMode.eSymbStop)
                    ElseIf Math.Abs(.Ende.Subtract(.Start).TotalSeconds) > 86399 And e.Row.ListItem(0).Checked Then
                        _IsIntern = True
                        e.Row.ListItem(0).Checked = False
                        _IsIntern = False
                        Dim Msg As String = "Die Dauer der Schicht übersteigt 24 Stunden." & _
                                            " Sie kann daher nicht zu einer Bruttolohnabrechnung herangezogen werden." & _
                                            Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                            "Bitte reparieren Sie zuerst die Schicht und erstellen Sie dann die Bruttolohnabrechnung."
                        QuavitoMsgBox.ShowHint(Me, Msg, "Schicht zu lang", ucQuavitoMsg.SymbolMode.eSymbStop)
                    End If
                End With

                btnShowPrev.Enabled = CheckForPrevEnable()
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Shows the input fields belonging to a checkbox only while it is checked. Unchecking the
    ''' limit option also sets the maximum percentage back to 0, so a hidden value is not sent with
    ''' the data.
    ''' </summary>
    Private Sub CheckBox_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkUseProv.QuavitoCheckChanged, chkUseArbWeg.QuavitoCheckChanged, chkUseZuBegr.QuavitoCheckChanged
        Dim Checker As ccQuavitoCheck = DirectCast(Sender, ccQuavitoCheck)

        Select Case True
            Case Sender.Equals(chkUseArbWeg)
                lblUseAbrWeg.Visible = Checker.Checked
                txtTmeArbWeg.Visible = Checker.Checked
            Case Sender.Equals(chkUseProv)
                lblUseProv.Visible = Checker.Checked
                txtDecProv.Visible = Checker.Checked
                chkProvNtt.Visible = Checker.Checked
            Case Sender.Equals(chkUseZuBegr)
                txtZuMax.Visible = Checker.Checked
                If Not Checker.Checked Then
                    txtZuMax.Value = 0D
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Collects the IDs of all checked shift rows and refuses to continue when there are none. It
    ''' then fills a new template from the input fields and sends it to the gateway with mode 0. A
    ''' TmxDbAccResult with DbRetVal 999 and no error opens the preview dialog. The dialog result
    ''' then decides whether the request is repeated with mode 10 (OK) or 11 (Retry), or dropped
    ''' (Cancel).
    ''' </summary>
    Private Sub btnShowPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnShowPrev.Click
        If Not _GtwAcc Is Nothing Then
            Dim ShftLst As New List(Of Integer)
            For Each elem As QuavitoCcListRow In lvwShft.Rows
                If elem.ListItem(0).Checked Then
                    If TypeOf (elem.Tag) Is BLA.TmxBlaShiftItem Then
                        ShftLst.Add(DirectCast(elem.Tag, BLA.TmxBlaShiftItem).ID)
                    End If
                End If
            Next

            If ShftLst.Count = 0 Then
                Dim Msg As String = "Es wurden keine Schichten für die Bruttolohnabrechnung ausgewählt. Eine Bearbeitung ist nicht möglich!"
                QuavitoMsgBox.ShowHint(Me, Msg, "Fehlende Auswahl", ucQuavitoMsg.SymbolMode.eSymbWarn)
                Exit Sub
            End If

            Dim Data As BLA.QuavitoBlaTmplData = New BLA.QuavitoBlaTmplData
            Dim Rslt As Object = Nothing
            Dim WithEr As Boolean = False

            ' In this mode the mask values are read into Data, and the DataCheck result decides
            ' whether processing continues.
            If HndlMaskValues(Data, False, True) Then
                ' The period defaults to the whole calendar month, e.g. month 3 of 2023 gives
                ' 01.03. to 31.03., and is then narrowed to the person's Von and Bis. If the
                ' person's Bis is 15.03., the period ends on 15.03.
                Data.Von = New Date(_GtwAcc.WorkYear, _CrntMonth, 1)
                Data.Bis = Data.Von.AddMonths(1).AddDays(-1)

                ' Requires a person in _CrntItem; it is set whenever HandleSelDrvrRow has loaded
                ' the shifts shown.
                If Data.Bis > _CrntItem.Bis Then
                    Data.Bis = _CrntItem.Bis
                End If

                If Data.Von < _CrntItem.Von Then
                    Data.Von = _CrntItem.Von
                End If

                With _GtwAcc
                    WithEr = .BLhnGenAbrDALLAVEL(Data, ShftLst, 0)
                    ' When the gateway has no result, Rslt stays Nothing and the Case Else below
                    ' reports "Nothing" as the object.
                    If .HasResult Then Rslt = .Result
                End With

                Select Case True
                    Case TypeOf (Rslt) Is TmxDbAccResult
                        With DirectCast(Rslt, TmxDbAccResult)
                            If .DbRetVal = 999 And Not .IsError Then
                                Dim dlg As New frmBLAprev
                                Dim CRes As DialogResult = Windows.Forms.DialogResult.None

                                ' The server's preview text is placed in the dialog before it is
                                ' shown modally. The dialog is disposed only after its result has
                                ' been read.
                                dlg.txtPrev.Text = .DbMessage
                                dlg.StartPosition = FormStartPosition.CenterScreen
                                CRes = dlg.ShowDialog(Me)

                                Call dlg.Dispose()


                                Select Case CRes
                                    Case Windows.Forms.DialogResult.OK
                                        WithEr = _GtwAcc.BLhnGenAbrDALLAVEL(Data, ShftLst, 10)
                                        If _GtwAcc.HasResult Then
                                            If TypeOf (_GtwAcc.Result) Is TmxDbAccResult Then
                                                With DirectCast(_GtwAcc.Result, TmxDbAccResult)
                                                    If .IsError Then
                                                        Dim Msg As String = "Fehlernummer: " & .DbRetVal.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10) & .DbMessage
                                                        QuavitoMsgBox.ShowHint(Me, Msg, .ErrTitle, ucQuavitoMsg.SymbolMode.eSymbErr)
                                                    Else
                                                        QuavitoMsgBox.ShowHint(Me, .DbMessage, .ErrTitle, ucQuavitoMsg.SymbolMode.eSymbNone)
                                                    End If
                                                End With
                                            End If
                                        Else
                                            _GtwAcc.ShowDallavelRes(Me, _GtwAcc.Result)
                                        End If
                                    Case Windows.Forms.DialogResult.Cancel 'Aktion abrechen
                                        '...nichts machen!
                                    Case Windows.Forms.DialogResult.Retry
                                        WithEr = _GtwAcc.BLhnGenAbrDALLAVEL(Data, ShftLst, 11)
                                        If _GtwAcc.HasResult Then
                                            If TypeOf (_GtwAcc.Result) Is TmxDbAccResult Then
                                                With DirectCast(_GtwAcc.Result, TmxDbAccResult)
                                                    If .IsError Then
                                                        Dim Msg As String = "Fehlernummer: " & .DbRetVal.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10) & .DbMessage
                                                        QuavitoMsgBox.ShowHint(Me, Msg, .ErrTitle, ucQuavitoMsg.SymbolMode.eSymbErr)
                                                    Else
                                                        QuavitoMsgBox.ShowHint(Me, .DbMessage, .ErrTitle, ucQuavitoMsg.SymbolMode.eSymbNone)
                                                    End If
                                                End With
                                            Else
                                                ' A file result is refreshed first, because its
                                                ' Exists value is cached. A file that has
                                                ' disappeared in the meantime gets a warning instead
                                                ' of being started by its full path.
                                                If TypeOf (_GtwAcc.Result) Is IO.FileInfo Then
                                                    Dim Fl As IO.FileInfo = DirectCast(_GtwAcc.Result, IO.FileInfo)

                                                    Fl.Refresh()
                                                    If Not Fl.Exists Then
                                                        QuavitoMsgBox.ShowHint(Me, "Die angeforderten PDF-Daten wurden zwischenzeitlich vom Computer entfernt!", "Verarbeitungshinweis", ucQuavitoMsg.SymbolMode.eSymbWarn)
                                                    Else
                                                        Process.Start(Fl.FullName)
                                                    End If
                                                End If
                                            End If
                                        Else
                                            _GtwAcc.ShowDallavelRes(Me, _GtwAcc.Result)
                                        End If
                                End Select
                            Else
                                Dim Hme As String = .DbMessage
                                Dim Hti As String = .ErrTitle

                                ' A result other than the preview case is shown as an error with
                                ' its number, or else as an info message with the database return
                                ' value.
                                If .IsError Then
                                    Hme = "Fehlernummer: " & .DbRetVal.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10) & Hme

                                    QuavitoMsgBox.ShowHint(Me, Hme, .ErrTitle, ucQuavitoMsg.SymbolMode.eSymbErr)
                                Else
                                    Hme = "DB-Rückgabe: " & .DbRetVal.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10) & Hme
                                    QuavitoMsgBox.ShowHint(Me, Hme, "Datenbankmeldung", ucQuavitoMsg.SymbolMode.eSymbInfo)
                                End If
                            End If
                        End With
                    ' A server error object is shown with its code, source and message, separated
                    ' by blank lines.
                    Case TypeOf (Rslt) Is QuavitoDallavelErrorObj
                        Dim Msg As String = String.Empty
                        With DirectCast(Rslt, QuavitoDallavelErrorObj)
                            Msg = "Fehlernummer:" & _
                                           .ErrCode.ToString & _
                                           Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                           "Fehlerquelle: " & .ErrSource & _
                                           Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                           "Fehlermeldung:" & Chr(13) & Chr(10) & _
                                           "----------------------------" & Chr(13) & Chr(10) & .ErrMessage
                            QuavitoMsgBox.ShowHint(Me, Msg, "Serverfehler: " & .ErrTitle, ucQuavitoMsg.SymbolMode.eSymbErr)
                        End With
                    Case Else
                        QuavitoMsgBox.ShowHint(Me, "Es wurde ein unerwartetes Objekt empfangen!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & "Objekt: " & If(Rslt Is Nothing, "Nothing", Rslt.GetType.Name), "Verarbeitungsproblem", ucQuavitoMsg.SymbolMode.eSymbWarn)
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Handles the shift context menu. "All" checks every valid shift, and "Invert" flips only the
    ''' valid ones. Both always uncheck incomplete and over-long shifts, under _IsIntern. "None"
    ''' unchecks every row without raising the flag. The button is re-evaluated once after all rows
    ''' have changed.
    ''' </summary>
    Private Sub cmsShiftsSel_Click(sender As System.Object, e As System.EventArgs) Handles tsmiAll.Click, tsmiNo.Click, tsmiInv.Click
        With sender
            Select Case True
                Case .Equals(tsmiAll)
                    For Each elem As QuavitoCcListRow In lvwShft.Rows
                        If TypeOf (elem.Tag) Is BLA.TmxBlaShiftItem And Not _IsIntern Then
                            With DirectCast(elem.Tag, BLA.TmxBlaShiftItem)
                                If .Unvollstdg Or Math.Abs(.Ende.Subtract(.Start).TotalSeconds) > 86399 Then
                                    _IsIntern = True
                                    elem.ListItem(0).Checked = False
                                    _IsIntern = False
                                Else
                                    _IsIntern = True
                                    elem.ListItem(0).Checked = True
                                    _IsIntern = False
                                End If
                            End With
                        End If
                    Next
                Case .Equals(tsmiInv)
                    For Each elem As QuavitoCcListRow In lvwShft.Rows
                        If TypeOf (elem.Tag) Is BLA.TmxBlaShiftItem And Not _IsIntern Then
                            With DirectCast(elem.Tag, BLA.TmxBlaShiftItem)
                                If .Unvollstdg Or Math.Abs(.Ende.Subtract(.Start).TotalSeconds) > 86399 Then
                                    _IsIntern = True
                                    elem.ListItem(0).Checked = False
                                    _IsIntern = False
                                Else
                                    _IsIntern = True
                                    elem.ListItem(0).Checked = Not elem.ListItem(0).Checked
                                    _IsIntern = False
                                End If
                            End With
                        End If
                    Next
                Case .Equals(tsmiNo)
                    For Each elem As QuavitoCcListRow In lvwShft.Rows
                        elem.ListItem(0).Checked = False
                    Next
            End Select
        End With
        lvwShft.Refresh()
        lvwShft.Invalidate()
        btnShowPrev.Enabled = CheckForPrevEnable()
    End Sub

    ''' <summary>
    ''' Shows the name of the clicked person. If the person differs from _CrntItem, the gateway is
    ''' asked for the shifts by month, work year, person ID and the item's ShiftIDs. A person
    ''' without shift IDs gets an empty list without any query. Any failure reports the reply and
    ''' empties the shift list. Exceptions, including those from a Nothing row, are swallowed.
    ''' </summary>
    Private Sub HandleSelDrvrRow(ByVal Row As QuavitoCcListRow)
        Try
            If Not Row.Tag Is Nothing Then
                If TypeOf (Row.Tag) Is BLA.TmxBlaPersSelItem Then
                    With DirectCast(Row.Tag, BLA.TmxBlaPersSelItem)
                        lblPers.Text = .Vorname & " " & .Nachname

                        Dim NewItem As Boolean = False
                        If _CrntItem Is Nothing Then
                            _CrntItem = DirectCast(Row.Tag, BLA.TmxBlaPersSelItem)
                            NewItem = True
                        Else
                            ' When the row's item equals the current one, the shift list is left
                            ' as it is, so the user's check marks survive a repeated click.
                            If Not _CrntItem.Equals(DirectCast(Row.Tag, BLA.TmxBlaPersSelItem)) Then
                                _CrntItem = DirectCast(Row.Tag, BLA.TmxBlaPersSelItem)
                                NewItem = True
                            End If
                        End If

                        If NewItem Then
                            With _GtwAcc
                                If _CrntItem.ShiftIDs.Count > 0 Then
                                    If .GetBLhnPersShtListDALLAVEL(_CrntMonth, _GtwAcc.WorkYear, _CrntItem.fkPersID, _CrntItem.ShiftIDs) Then
                                        If .HasResult Then
                                            If TypeOf (.Result) Is Collection Then
                                                Call FillShifts(DirectCast(.Result, Collection))
                                            Else
                                                Call FillShifts(New Collection) 'Nur leeren!
                                            End If
                                            ' The period label is updated only after a successful
                                            ' query that returned a result.
                                            SetCalcTimeSpan(DirectCast(Row.Tag, BLA.TmxBlaPersSelItem))
                                        End If
                                    Else
                                        If .HasResult Then
                                            ' A failed query is reported by the type of its reply:
                                            ' a database result as an error or a server message,
                                            ' anything else as an unexpected type.
                                            If TypeOf (.Result) Is TmxDbAccResult Then
                                                With DirectCast(.Result, TmxDbAccResult)
                                                    If .IsError Then
                                                        Dim Hme As String = "Fehlernummer: " & .DbRetVal.ToString & Chr(13) & Chr(10) & Chr(13) & Chr(10) & .DbMessage
                                                        Dim Hti As String = .ErrTitle
                                                        If String.IsNullOrEmpty(Hti) Then Hti = "Verarbeitungsfehler Server!"
                                                        QuavitoMsgBox.ShowHint(Me, Hme, Hti, ucQuavitoMsg.SymbolMode.eSymbErr)
                                                    Else
                                                        QuavitoMsgBox.ShowHint(Me, .DbMessage, "Server-Meldung", ucQuavitoMsg.SymbolMode.eSymbInfo)
                                                    End If
                                                End With
                                            Else
                                                Dim Hme As String = "Es wurde ein unerwarteter Datentyp zurückgegeben!" & _
                                                                    Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                                                    "     Datentyp: " & .Result.GetType.Name

                                                QuavitoMsgBox.ShowHint(Me, Hme, "Verarbeitungsproblem", ucQuavitoMsg.SymbolMode.eSymbWarn)
                                            End If
                                        Else
                                            QuavitoMsgBox.ShowHint(Me, "Die Abfrage konnte leider nicht ausgeführt werden", "Verarbeitungsproblem", ucQuavitoMsg.SymbolMode.eSymbWarn)
                                        End If

                                        Call FillShifts(New Collection)
                                    End If
                                Else
                                    Call FillShifts(New Collection)
                                End If
                            End With
                        End If
                    End With
                Else
                    _CrntItem = Nothing
                    lblPers.Text = String.Empty
                End If
            Else
                _CrntItem = Nothing
                lblPers.Text = String.Empty
            End If

            ' Runs for every selection, so a repeated click on the current person loads the
            ' person's stored values into the input fields again while keeping the shift checks.
            If Not _CrntItem Is Nothing Then
                ' The person item is used as template data; in load mode HndlMaskValues only reads
                ' from it.
                Dim Tmpl As BLA.QuavitoBlaTmplData = _CrntItem
                HndlMaskValues(Tmpl, True, False)
            Else
                lblPers.Text = String.Empty
                Call FillShifts(New Collection)
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Returns True only when a driver row is selected and at least one shift row is checked. The
    ''' loop stops at the first checked row. Any exception yields False.
    ''' </summary>
    Private Function CheckForPrevEnable() As Boolean
        Dim RetVal As Boolean

        Try
            RetVal = False

            If Not lvwDrvr.SelectedRow Is Nothing Then
                If lvwShft.Rows.Count > 0 Then
                    For Each elem As QuavitoCcListRow In lvwShft.Rows
                        If elem.ListItem(0).Checked Then
                            RetVal = True
                            Exit For
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            RetVal = False
        End Try

        Return RetVal
    End Function

    ''' <summary>
    ''' Shows the overlap of the selected month with the person's Von–Bis range. S is the first
    ''' moment of the month and E its last second. The four branches cover every combination of the
    ''' two comparisons. Example: March 2023 with Von 10.03. and Bis 30.04. takes the second branch
    ''' and shows "10/03/ bis zum 31/03/". The "/" in the format is replaced by the current
    ''' culture's date separator.
    ''' </summary>
    Public Sub SetCalcTimeSpan(ByVal X As BLA.TmxBlaPersSelItem)
        Try
            Dim S As New Date(_GtwAcc.WorkYear, _CrntMonth, 1)
            Dim E As Date = S.AddMonths(1).AddSeconds(-1)

            If S >= X.Von And E <= X.Bis Then
                lblZeitr.Text = S.ToString("dd/MM/") & " bis zum " & E.ToString("dd/MM/")
            ElseIf X.Von > S And E <= X.Bis Then
                lblZeitr.Text = X.Von.ToString("dd/MM/") & " bis zum " & E.ToString("dd/MM/")
            ElseIf S >= X.Von And X.Bis < E Then
                lblZeitr.Text = S.ToString("dd/MM/") & " bis zum " & X.Bis.ToString("dd/MM/")
            ElseIf X.Von > S And X.Bis < E Then
                lblZeitr.Text = X.Von.ToString("dd/MM/") & " bis zum " & X.Bis.ToString("dd/MM/")
            End If
        Catch ex As Exception
            lblZeitr.Text = "Verarbeitungsfehler"
        End Try
    End Sub

    ''' <summary>
    ''' Warns about the short-pause option only when the box is checked and visible and the registry
    ''' handler asks for this kind of warning. After the warning has been shown, the current time is
    ''' stored in _RegHdl.BestLHN.
    ''' </summary>
    Private Sub chkPause15_QuavitoCheckChanged(sender As Object, e As EventArgs) Handles chkPause15.QuavitoCheckChanged
        Dim Disp As Boolean = chkPause15.Checked And chkPause15.Visible
        Dim ShowWarn As Boolean = If(Disp, _RegHdl.ZeigeWarnung(QuavitoRegHdlAllg.QuavitoEnumWarnAusw.Lohndaten), False)

        If ShowWarn Then
            Dim Msg As String = "Der Einsatz der Option" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                "    ""mit kurzen Pausen""" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                "kann im Wirkbetrieb unter Umständen" & Chr(13) & Chr(10) & _
                                "gesetzlich nicht zulässig sein!" & Chr(13) & Chr(10) & Chr(13) & Chr(10) & _
                                "Bitte beraten Sie sich mit Ihrem Rechtsanwalt oder" & Chr(13) & Chr(10) & _
                                "Steuerberater bevor Sie eine Bruttolohnabrechnung mit" & Chr(13) & Chr(10) & _
                                "dieser Option erstellen!"
            QuavitoMsgBox.ShowHint(Me, Msg, "WICHTIGER HINWEIS!", ucQuavitoMsg.SymbolMode.eSymbAttention)

            _RegHdl.BestLHN = Now
        End If
    End Sub
End Class
