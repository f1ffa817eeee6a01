' Shows a list of accounts read from a gateway and lets the user edit or delete the one picked
' there. QuavitoInitControl must run first: it stores the gateway, builds the list columns and
' loads the rows through ReadActlAccounts into _KtoList. Double-clicking a row copies its account
' into the text boxes and Yes/No checkbox pairs and keeps it in _CrntKto. The OK and delete
' buttons send _CrntKto to the gateway's edit call. On success they mark data as changed, refresh
' the gateway's account lists, reload the rows and clear the form.
Option Strict On
Imports Weltenor.Common
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc
Imports Weltenor.Common.Gui

Partial Public Class ucQuavariaKonten

    Public Sub New()
        MyBase.New()

        'Dieser Aufruf ist für den Windows Form-Designer notwendig.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Returns True only when loading gets through without an exception. Every later gateway call
    ''' uses the _GtwAcc stored here, so the buttons and row reads depend on this call having run.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            InitList()
            FillList()
            ' _ReadFailed is set only when ReadActlAccounts throws. When the gateway simply
            ' returns no result, this still reports True with an empty list.
            If _ReadFailed Then QuavitoInitControl = False
            Me.Refresh()

        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function


    Private Sub InitList()
        Try
            ' Columns are added only once, because InitList runs both from Load and from
            ' QuavitoInitControl.
            If lvwSel.Headers.Count = 0 Then
                With lvwSel
                    .ItemHeight = 20
                    .WithMouseHover = False

                    Dim Col As New QuavitoCcListColumn
                    With Col
                        .ColumnWidth = 100
                        .ColumnName = "KtoNr"
                        ' The account number is typed as a 32-bit integer and formatted with
                        ' "#####0", so 42 shows as "42" and 0 shows as "0".
                        .ColumnDataType = quavitoCciListDataTypes.Integer32
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .ColumnChecked = False
                        .Text = "Kontonr."
                        .DataFormat = "#####0"
                    End With
                    .Headers.Add(Col)

                    Col = New QuavitoCcListColumn
                    With Col
                        .ColumnWidth = 100
                        .ColumnName = "Datev"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Me.Font
                        .Text = "Datev-Nr."
                    End With
                    .Headers.Add(Col)

                    Col = New QuavitoCcListColumn
                    With Col
                        .ColumnWidth = 400
                        .ColumnName = "Bez"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Kontobezeichnung"
                    End With
                    .Headers.Add(Col)

                    Col = New QuavitoCcListColumn
                    With Col
                        .ColumnWidth = 120
                        .ColumnName = "Akt"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleCenter
                        ' A checked column with click changes turned off shows the flag as a
                        ' checkbox the user cannot toggle in the list. The flags are edited only
                        ' through the checkbox pairs below it.
                        .ColumnChecked = True
                        .ColumnCheckChangeByClick = False
                        .HeaderFont = Me.Font
                        .Text = "deaktiviert"
                    End With

                    .Headers.Add(Col)

                    Col = New QuavitoCcListColumn
                    With Col
                        .ColumnWidth = 120
                        .ColumnName = "Sys"
                        .ColumnDataType = quavitoCciListDataTypes.String
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleCenter
                        .ColumnChecked = True
                        .ColumnCheckChangeByClick = False
                        .HeaderFont = Me.Font
                        .Text = "System"
                    End With

                    .Headers.Add(Col)

                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ucQuavariaKonten_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        For Each ctrl As Control In Me.Controls
            ' Gives the custom checkboxes the control's own background so they blend with it.
            If TypeOf ctrl Is ccQuavitoCheck Then ctrl.BackColor = Me.BackColor
        Next

        If quavitoCmbReceive.Rows.Count = 0 Then
        End If

        ' Runs here as well as in QuavitoInitControl, whichever comes first. The header guard in
        ' InitList keeps the columns from being added twice.
        InitList()
    End Sub

    Private Sub FillList()
        With lvwSel
            Dim Row As QuavitoCcListRow = Nothing
            Dim Item As QuavitoCcListItem = Nothing

            ' Rows are cleared before reading, so a failed or empty read leaves an empty list and
            ' not stale rows.
            .Rows.Clear()

            If ReadActlAccounts() Then
                For Each Akt As QuavitoQuavariaKonto In _KtoList
                    ' Accounts with an ID of 0 or less are skipped and never appear in the list.
                    If Akt.ID > 0 Then
                        Row = lvwSel.Rows.Add
                        ' The double-click handler takes the account back from this Tag, so the
                        ' row and the list entry share one object.
                        Row.Tag = Akt
                        ' Deleted accounts stay visible but are struck out.
                        Row.IsStrikeOut = Akt.Deleted
                        Row.Add(Akt.KtoNr)
                        Row.Add(Akt.DatevKto)
                        Row.Add(Akt.KtoBez)

                        ' Cells are added in header order. The last two pass empty text plus the
                        ' flag, which fills the checkbox columns "deaktiviert" and "System".
                        Row.Add("", Akt.IsDeAct)
                        Row.Add("", Akt.IsSystem)
                    End If
                Next
            End If

            .Refresh()
        End With
    End Sub

    Private _KtoList As QuavitoQuavariaKontenCol
    Private _ReadFailed As Boolean = False

    ''' <summary>
    ''' If QuavariaGetKtoList itself returns False, this still returns True and _KtoList keeps its
    ''' earlier content, or becomes empty.
    ''' </summary>
    Private Function ReadActlAccounts() As Boolean
        Try
            ' Assigning the function name sets the default return value to True. Only the paths
            ' below that end in Return False change it.
            ReadActlAccounts = True
            _ReadFailed = False
            With _GtwAcc
                ' Asks for the list sorted by account number. The result is read only when the
                ' call returns True and HasResult is set.
                If .QuavariaGetKtoList(QuavitoQuavariaKtoSortModes.KtoNr, True, False, True) Then
                    If .HasResult Then
                        _KtoList = CType(.Result, QuavitoQuavariaKontenCol)
                    Else
                        MsgBox("Es wurden keine Kontodaten gelesen!", MsgBoxStyle.Information, "Fehler in der Datenabfrage")
                        ' Leaves _KtoList as it was, so FillList adds no rows because it checks
                        ' this return value.
                        Return False
                    End If
                End If
            End With
        Catch ex As Exception
            _ReadFailed = True
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "Fehler in der Datenabfrage")
            Return False
        End Try

        ' Replaces Nothing with an empty collection so later loops over _KtoList do not fail on a
        ' first read without data.
        If _KtoList Is Nothing Then _KtoList = New QuavitoQuavariaKontenCol

    End Function

    Private Sub SaveData()
        ' SaveData and DeleteData only set _DataChanged. The gateway call has already happened in
        ' the button handler.
        _DataChanged = True
    End Sub

    Private Sub DeleteData()
        _DataChanged = True
    End Sub

    Private Sub UpdateBaseData()
        ' The gateway's shared account lists are refreshed only after a save or delete in this
        ' control has succeeded.
        If _DataChanged Then
            _GtwAcc.RefreshQuavariaAccountLists()
        End If
    End Sub

    Private _DataChanged As Boolean = False
    Private _GtwAcc As QuavitoGateWayAccess

    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        Try
            ' Rows from FillList always carry a QuavitoQuavariaKonto in their Tag.
            If TypeOf e.Row.Tag Is QuavitoQuavariaKonto Then
                ' Deleted accounts can be shown but not loaded for editing, so _CrntKto never
                ' holds one from a double-click.
                If CType(e.Row.Tag, QuavitoQuavariaKonto).Deleted Then
                    MsgBox("Gelöschte Konten sind nur der Vollständigkeit (referenzielle Integrität)" & vbCrLf & _
                           "und können nicht mehr bearbeitet werden!", MsgBoxStyle.Information, "Beareitungshinweis")
                    Exit Sub
                End If
                ' _CrntKto is the row's Tag object itself. OK therefore writes the edited values
                ' into the list entry before the gateway confirms them.
                _CrntKto = CType(e.Row.Tag, QuavitoQuavariaKonto)


                With _CrntKto
                    txtKtoNr.Value = _CrntKto.KtoNr
                    txtKtoDtv.Value = _CrntKto.DatevKto
                    txtKtoBez.Text = _CrntKto.KtoBez
                    ' Each flag is shown as a pair of checkboxes, with exactly one of the two
                    ' checked.
                    If .IsDeAct Then
                        chkDeakN.Checked = False : chkDeakY.Checked = True
                    Else
                        chkDeakN.Checked = True : chkDeakY.Checked = False
                    End If
                    If .IsSystem Then
                        chkSysN.Checked = False : chkSysY.Checked = True
                    Else
                        chkSysN.Checked = True : chkSysY.Checked = False
                    End If
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Starts as a fresh account, so pressing OK before any row is double-clicked sends a newly
    ''' built account to the edit call.
    ''' </summary>
    Private _CrntKto As New QuavitoQuavariaKonto

    ''' <summary>
    ''' Guards against re-entry, because setting Checked on the partner checkbox raises this same
    ''' event again.
    ''' </summary>
    Private _IsIntern As Boolean = False

    Private Sub CheckBoxes_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkDeakY.QuavitoCheckChanged, chkDeakN.QuavitoCheckChanged, chkSysN.QuavitoCheckChanged, chkSysY.QuavitoCheckChanged
        Try
            If Not _IsIntern Then
                _IsIntern = True
                Try
                    Dim B As Boolean = True
                    ' B is always True, so each test reads as "Sender is this checkbox". For
                    ' example, checking chkDeakN sets chkDeakY to False, and the event raised by
                    ' that change is skipped by _IsIntern.
                    If B = Sender.Equals(chkDeakN) Then
                        chkDeakY.Checked = Not chkDeakN.Checked
                    ElseIf B = Sender.Equals(chkDeakY) Then
                        chkDeakN.Checked = Not chkDeakY.Checked
                    ElseIf B = Sender.Equals(chkSysN) Then
                        chkSysY.Checked = Not chkSysN.Checked
                    ElseIf B = Sender.Equals(chkSysY) Then
                        chkSysN.Checked = Not chkSysY.Checked
                    End If

                Catch ex As Exception

                End Try
            End If
        Finally
            ' Clears the guard even if setting a checkbox throws, so later clicks are not ignored.
            _IsIntern = False
        End Try
    End Sub


    Private Sub quavitoButton_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles quavitoBtnDel.QuavitoCtrlEvent, quavitoBtnOk.QuavitoCtrlEvent
        If Sender.Equals(quavitoBtnOk) Then
            With _CrntKto
                ' Only number, description, Datev number and the deactivation flag come from the
                ' form. KtoPersNr is forced to 0, and IsSystem keeps the loaded value because
                ' chkSysY is never read here.
                .KtoNr = txtKtoNr.Value
                .KtoBez = txtKtoBez.Text
                .DatevKto = txtKtoDtv.Value
                .KtoPersNr = 0
                .IsDeAct = chkDeakY.Checked
            End With
        Else
            ' Delete sends _CrntKto as last loaded, marked Deleted. Unsaved edits in the text
            ' boxes are not copied into it.
            _CrntKto.Deleted = True
        End If

        ' A True return with a result means the gateway reported an error in a
        ' QuavitoDbAccResult; a True return without a result means success.
        If _GtwAcc.QuavariaEditKontoItem(_CrntKto) Then
            If _GtwAcc.HasResult Then
                With CType(_GtwAcc.Result, QuavitoDbAccResult)
                    MsgBox("Fehlernummer: " & .RetCode.ToString & vbCrLf & _
                           "Fehlerbeschreibung: " & vbCrLf & vbCrLf & _
                           .RetMsg, MsgBoxStyle.Exclamation, "Fehler bei der Datenspeicherung!")
                    txtKtoNr.Focus()
                End With
            Else
                ' Order matters: mark the change, refresh the gateway lists, then reload the rows
                ' from the gateway, and only then drop the current account.
                If Sender.Equals(quavitoBtnOk) Then SaveData() Else DeleteData()
                UpdateBaseData()
                FillList()
                _CrntKto = New QuavitoQuavariaKonto
                txtKtoBez.Text = "" : txtKtoDtv.Value = 0 : txtKtoNr.Value = 0
                ' Checking the N boxes raises the check event, which unchecks the matching Y
                ' boxes.
                chkDeakN.Checked = True : chkSysN.Checked = True
                txtKtoNr.Focus()
            End If
        Else
            MsgBox("Fehler beim Speichern der Kontodaten", MsgBoxStyle.Exclamation, "Programm-Meldung")
            txtKtoNr.Focus()
        End If
        ' Clears the delete mark on every path. After a failed delete, the shared object would
        ' otherwise stay marked Deleted and be sent that way by the next OK.
        _CrntKto.Deleted = False
    End Sub

End Class
