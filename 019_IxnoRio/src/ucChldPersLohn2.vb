' Provides an editor for one person's dated pay settings: a list of date ranges on the left and a
' form for a single entry. QuavitoInitControl loads the person's entries through the gateway into
' _AddDataCol, and FillList shows them sorted. A row click copies that entry into the form through
' DataFromClass. The save and delete buttons write the form back with DataToClass, merge it into
' the collection and send the whole collection through the gateway. After a save or delete the
' list is reloaded and the form is reset. The check-box handlers share the _IsInternal flag so
' that their own changes to other boxes do not trigger the handlers again.
Imports QuavitoBase02.quavitoDataAccBase
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal
Imports Weltenor.Common
Imports QuavitoBase02.QuavitoTaxiBase01.QuavitoPersInfo01

Public Class ucChldPersLohn2
    ''' <summary>
    ''' Gateway set by QuavitoInitControl; every load, save and rights check in this control goes
    ''' through it, so QuavitoInitControl must run before any button is used.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    ''' <summary>
    ''' Set while a check-box handler changes other boxes. Those changes raise the same events
    ''' again, and the re-entered handler sees the flag and does nothing.
    ''' </summary>
    Private _IsInternal As Boolean = False
    Private _ParentPers As QuavitoPersonItem = Nothing
    ''' <summary>
    ''' All entries of the person, as last loaded from the gateway plus any entry added by the save
    ''' or delete buttons.
    ''' </summary>
    Private _AddDataCol As QuavitoPersonAddData01Col = New QuavitoPersonAddData01Col
    ''' <summary>
    ''' Entry shown in the form. After a row click it is the same object as the one in the row's
    ''' Tag, so DataToClass writes straight into the collection's entry.
    ''' </summary>
    Private _CrntData As QuavitoPersonAddData01 = New QuavitoPersonAddData01

    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub
   
    ''' <summary>
    ''' Returns True unless an exception occurs. When _GtwAcc.GetPersAddDataList reports False, the
    ''' collection is left as it was before the call.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess, ByVal ParentPers As QuavitoPersonItem) As Boolean
        Dim Ex As Exception
        Try

            QuavitoInitControl = True

            _GtwAcc = GtwAcc
            _ParentPers = ParentPers

            Me.Enabled = Not (_ParentPers Is Nothing)

            ' For a person marked deleted, the control stays readable but new, save and delete are
            ' disabled, and the deleted label is shown.
            If _ParentPers.IsDeleted Then
                btnNew.Enabled = False
                btnOK.Enabled = False
                btnDel.Enabled = False
                lblDel.Visible = True
            Else
                btnNew.Enabled = True
                btnOK.Enabled = True
                btnDel.Enabled = True
                lblDel.Visible = False
            End If


            ' The gateway returns success as a Boolean and hands the data over in its Result
            ' property. A Nothing result is replaced by an empty collection, so later code never
            ' has to test for Nothing.
            If _GtwAcc.GetPersAddDataList(_ParentPers.IDint32, True) Then
                _AddDataCol = DirectCast(_GtwAcc.Result, QuavitoPersonAddData01Col)
                If _AddDataCol Is Nothing Then _AddDataCol = New QuavitoPersonAddData01Col
            End If

            ' The list is filled before the form. _CrntData is still a fresh instance at this
            ' point, so the form opens with default values.
            FillList()
            DataFromClass()

            txtDteVon.Focus()
        Catch Ex
            Return False
        End Try
    End Function

    Private Sub InitList()
        Dim NewCol As QuavitoCcListColumn
        Dim Ex As Exception
        Try
            ' Load can run more than once. The header count check keeps the two columns from being
            ' added twice.
            If LvwSel.Headers.Count = 0 Then
                With LvwSel

                    NewCol = New QuavitoCcListColumn
                    With NewCol
                        .ColumnWidth = 150
                        .ColumnName = "von"
                        .ColumnDataType = quavitoCciListDataTypes.QuavitoCciText
                        .HeaderAlignment = ContentAlignment.MiddleCenter
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "von"
                    End With
                    .Headers.Add(NewCol)

                    NewCol = New QuavitoCcListColumn
                    With NewCol
                        .ColumnWidth = 150
                        .ColumnName = "bis"
                        .ColumnDataType = quavitoCciListDataTypes.QuavitoCciText
                        .HeaderAlignment = ContentAlignment.MiddleCenter
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "bis"
                    End With
                    .Headers.Add(NewCol)

                End With
            End If
        Catch Ex
            'Irgendwas
        End Try
    End Sub

    Private Sub ucChldPersLohn2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim C As Control
        Dim Ex As Exception
        Try

            ' Only top-level controls are passed here; SetBckColor walks down into the nested
            ' containers itself.
            For Each C In Me.Controls
                SetBckColor(C)
            Next

            InitList()
        Catch Ex
            'Nix zu sagen
        End Try

    End Sub

    ''' <summary>
    ''' Recurses through container controls and gives each ccQuavitoCheck the control's own
    ''' background colour. A check box is not searched for children.
    ''' </summary>
    Private Sub SetBckColor(ByVal C As Control)
        Dim Ex As Exception
        Try
            If TypeOf C Is ccQuavitoCheck Then
                C.BackColor = Me.BackColor
            Else
                If C.HasChildren Then

                    For Each C2 As Control In C.Controls
                        SetBckColor(C2)
                    Next
                End If
            End If
        Catch Ex

        End Try
    End Sub

    ''' <summary>
    ''' Handles chkAbTyp2, chkAbTyp4 and chkAbTyp5 as a radio group that is enabled by chkAbTyp1.
    ''' The unit label shows "%" for chkAbTyp2 and "Euro" for the other two.
    ''' </summary>
    Private Sub chkAbTyp1_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkAbTyp1.QuavitoCheckChanged, chkAbTyp2.QuavitoCheckChanged, chkAbTyp3.QuavitoCheckChanged, chkAbTyp4.QuavitoCheckChanged, chkAbTyp5.QuavitoCheckChanged

        If Not _IsInternal Then
            _IsInternal = True
            Select Case True
                Case Sender.Equals(chkAbTyp1)
                    ' chkAbTyp1 is the master switch: unchecking it hides the type boxes, the
                    ' amount field and its labels.
                    chkAbTyp2.Visible = chkAbTyp1.Checked
                    chkAbTyp3.Visible = chkAbTyp1.Checked And chkAbTyp2.Checked
                    chkAbTyp4.Visible = chkAbTyp1.Checked
                    chkAbTyp5.Visible = chkAbTyp1.Checked
                    lblAbTxt.Visible = chkAbTyp1.Checked
                    txtBetrAb.Visible = chkAbTyp1.Checked
                    lblAbEinh.Visible = chkAbTyp1.Checked

                Case Sender.Equals(chkAbTyp2)
                    If chkAbTyp2.Checked Then
                        chkAbTyp4.Checked = False
                        chkAbTyp5.Checked = False
                        lblAbEinh.Text = "%"
                    Else
                        ' The sender was just unchecked, so the And is False and the condition
                        ' holds. The box is checked again, which means clicking the active choice
                        ' cannot leave none selected. _IsInternal stops this change from
                        ' re-entering the handler.
                        If Not (chkAbTyp2.Checked And chkAbTyp4.Checked And chkAbTyp5.Checked) Then
                            chkAbTyp2.Checked = True
                            lblAbEinh.Text = "%"
                        End If
                    End If

                Case Sender.Equals(chkAbTyp4)
                    If chkAbTyp4.Checked Then
                        chkAbTyp2.Checked = False
                        chkAbTyp5.Checked = False
                        lblAbEinh.Text = "Euro"
                    Else
                        If Not (chkAbTyp2.Checked And chkAbTyp4.Checked And chkAbTyp5.Checked) Then
                            chkAbTyp4.Checked = True
                            lblAbEinh.Text = "Euro"
                        End If
                    End If

                Case Sender.Equals(chkAbTyp5)
                    If chkAbTyp5.Checked Then
                        chkAbTyp2.Checked = False
                        chkAbTyp4.Checked = False
                        lblAbEinh.Text = "Euro"
                    Else
                        If Not (chkAbTyp2.Checked And chkAbTyp4.Checked And chkAbTyp5.Checked) Then
                            chkAbTyp5.Checked = True
                            lblAbEinh.Text = "Euro"
                        End If
                    End If


            End Select

            ' Recomputed after every change, because the net option only applies to the percentage
            ' deduction while the deduction is on.
            chkAbTyp3.Visible = chkAbTyp1.Checked And chkAbTyp2.Checked
            _IsInternal = False
        End If

    End Sub

    ''' <summary>
    ''' The extra option is only offered when the chkUnt box is checked.
    ''' </summary>
    Private Sub chkUnt_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkUnt.QuavitoCheckChanged

        chkGering.Visible = chkUnt.Checked

    End Sub

    ''' <summary>
    ''' chkLhnTyp1 to chkLhnTyp3 act as an exclusive pay-type group, with the same snap-back on
    ''' unchecking as the deduction group. chkLhnTyp4 switches commission between net and gross
    ''' turnover.
    ''' </summary>
    Private Sub chkLhnTyp1_QuavitoCheckChanged(ByVal Sender As Object, ByVal e As System.EventArgs) Handles chkLhnTyp1.QuavitoCheckChanged, chkLhnTyp2.QuavitoCheckChanged, chkLhnTyp3.QuavitoCheckChanged, chkLhnTyp4.QuavitoCheckChanged
        Dim MsgTxt As String
        Dim MsgRes As MsgBoxResult

        If Not _IsInternal Then
            _IsInternal = True
            Select Case True
                Case Sender.Equals(chkLhnTyp1)
                    If chkLhnTyp1.Checked Then
                        chkLhnTyp2.Checked = False
                        chkLhnTyp3.Checked = False
                        lblLhnTxt.Text = "Euro / Stunde"
                    Else
                        If Not (chkLhnTyp1.Checked And chkLhnTyp2.Checked And chkLhnTyp3.Checked) Then
                            chkLhnTyp1.Checked = True
                            lblLhnTxt.Text = "Euro / Stunde"
                        End If
                    End If

                Case Sender.Equals(chkLhnTyp2)
                    If chkLhnTyp2.Checked Then
                        chkLhnTyp1.Checked = False
                        chkLhnTyp3.Checked = False
                        lblLhnTxt.Text = "Euro Festgehalt"
                    Else
                        If Not (chkLhnTyp1.Checked And chkLhnTyp2.Checked And chkLhnTyp3.Checked) Then
                            chkLhnTyp2.Checked = True
                            lblLhnTxt.Text = "Euro Festgehalt"
                        End If
                    End If

                Case Sender.Equals(chkLhnTyp3)
                    If chkLhnTyp3.Checked Then
                        chkLhnTyp1.Checked = False
                        chkLhnTyp2.Checked = False
                    Else
                        If Not (chkLhnTyp1.Checked And chkLhnTyp2.Checked And chkLhnTyp3.Checked) Then
                            chkLhnTyp3.Checked = True
                        End If
                    End If
                    ' Choosing the commission type first asks for confirmation. Both on the first
                    ' check and on a snap-back re-check the warning appears.
                    If chkLhnTyp3.Checked Then
                        MsgTxt = "ACHTUNG" & vbNewLine & vbNewLine & _
                                 "Derzeit herrschen rechtlich unterschiedliche Auffassungen darüber, ob eine provisionsabhängige Entlohnung von Fahrpersonal auf Taxen zulässig ist." & vbNewLine & vbNewLine & _
                                 "Halten Sie unbedingt mit einem Rechtsanwalt und/oder der für Sie zuständigen Aufsichtsbehörde bzw. dem für Sie zuständigen Amt für Arbeitsschutz Rücksprache ob Sie diese Entlohnungsvariante anwenden können." & vbNewLine & vbNewLine & _
                                 "Wir empfehlen im Zweifelsfall sicherheitshalber die Entlohnung auf Stundenlohnbasis" & vbNewLine & vbNewLine & _
                                 "Möchten Sie dennoch Provisionslohn zahlen?"
                        MsgRes = QuavitoMsgBox.ShowYesNo(Me, MsgTxt, "WICHTIG: Rechtlicher Hinweis", ucQuavitoMsg.SymbolMode.QuavitoCciMsgAttention)
                        ' The box keeps its check only on Yes. On No, hourly pay (chkLhnTyp1) is
                        ' selected instead, so the group never ends up empty.
                        chkLhnTyp3.Checked = MsgRes = MsgBoxResult.Yes
                        If chkLhnTyp3.Checked Then
                            If chkLhnTyp4.Checked Then
                                lblLhnTxt.Text = "Prozent vom Nettoumsatz"
                            Else
                                lblLhnTxt.Text = "Prozent vom Bruttoumsatz"
                            End If
                        Else
                            chkLhnTyp1.Checked = True
                            lblLhnTxt.Text = "Euro / Stunde"
                        End If

                    End If

                Case Sender.Equals(chkLhnTyp4)

                    ' The net/gross box only changes the label text while commission is chosen;
                    ' otherwise its change has no visible effect.
                    If chkLhnTyp3.Checked Then
                        If chkLhnTyp4.Checked Then
                            lblLhnTxt.Text = "Prozent vom Nettoumsatz"
                        Else
                            lblLhnTxt.Text = "Prozent vom Bruttoumsatz"
                        End If
                    End If


            End Select

            ' The net/gross option is shown only for commission pay.
            chkLhnTyp4.Visible = chkLhnTyp3.Checked

            _IsInternal = False
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the list from _AddDataCol in date order. Each row keeps its entry object in Tag so
    ''' that a row click can load it.
    ''' </summary>
    Private Sub FillList()
        Dim NewRow As QuavitoCcListRow
        Dim NewItem As QuavitoCcListItem
        Dim Dta As QuavitoPersonAddData01
        Dim Ex As Exception

        Try

            ' The collection itself is reordered, so its indexes after this call follow the
            ' display order.
            _AddDataCol.Sort(New QuavitoPersonAddData01Col.SortAddDataByDate(True))

            '**** neu :21.01.2007
            LvwSel.Rows.Clear()

            NewRow = Nothing
            NewItem = Nothing

            For Each Dta In _AddDataCol
                NewRow = LvwSel.Rows.Add
                With NewRow
                    .Tag = Dta
                    ' Dates outside the years 2000 to 2099 are shown as "offen". For example, a
                    ' DteVon in 1899 shows "offen" in the von column, and a DteBis in 2100 shows
                    ' "offen" in the bis column.
                    If Dta.DteVon.Year < 2000 Then
                        .Add("offen")
                    Else
                        .Add(Dta.DteVon.ToString("dd/MM/yyyy"))
                    End If
                    If Dta.DteBis.Year > 2099 Then
                        .Add("offen")
                    Else
                        .Add(Dta.DteBis.ToString("dd/MM/yyyy"))
                    End If

                    ' Deleted entries stay in the list but are drawn struck through; a click on
                    ' them is refused by LvwSel_QuavitoRowClicked.
                    If Dta.IsDeleted Then
                        With .ListItem(0)
                            .UseStandardFont = False
                            .Font = New Font(LvwSel.DataFont, FontStyle.Strikeout)
                        End With

                        With .ListItem(1)
                            .UseStandardFont = False
                            .Font = New Font(LvwSel.DataFont, FontStyle.Strikeout)
                        End With
                    End If

                End With

            Next

        Catch Ex
            'Nix zu sagen
        End Try

        ' Runs outside the Try, so the list is redrawn even if filling stopped early.
        LvwSel.Refresh()

    End Sub

#Region "Content to Class"

    ''' <summary>
    ''' Copies the form into _CrntData, creating it when Nothing, and returns False only if an
    ''' exception occurs. It also ties the entry to the parent person through FkPers.
    ''' </summary>
    Private Function DataToClass() As Boolean
        Dim Ex As Exception
        Try

            DataToClass = True

            If _CrntData Is Nothing Then _CrntData = New QuavitoPersonAddData01

            With _CrntData
                .FkPers = _ParentPers.IDint32
                .DteVon = txtDteVon.Value
                .DteBis = txtDteBis.Value
                ' The entry flag is stored inverted from the box. DataFromClass applies the same
                ' inversion when it reads the entry back.
                .IsUntern = Not chkUnt.Checked
                .IsGering = chkGering.Checked
                .MinKmSchn = txtBtrMinKm.Value

                'chkAbschlgTyp Auswerten

                If chkAbTyp1.Checked Then
                    ' The first checked box wins, in the order 2, 4, 5, giving types 1, 2 and 3.
                    ' If none is checked while the deduction is on, type 1 is used. Type 0 means
                    ' no deduction.
                    Select Case True
                        Case chkAbTyp2.Checked
                            .AbschlagTyp = 1
                        Case chkAbTyp4.Checked
                            .AbschlagTyp = 2
                        Case chkAbTyp5.Checked
                            .AbschlagTyp = 3
                        Case Else
                            .AbschlagTyp = 1
                    End Select
                Else
                    .AbschlagTyp = 0
                End If

                .IsAbschlgNetto = chkAbTyp3.Checked
                .Abschlag = txtBetrAb.Value

                .LohnBetrag = txtBetrLohn.Value
                .IsLohnNetto = chkLhnTyp4.Checked

                'chkLohnTyp auswerten

                Select Case True
                    ' A zero amount overrides every pay type. For example, an amount of 0 with
                    ' commission checked stores LohnTyp 0 and LohnBetrag 0.
                    Case txtBetrLohn.Value = 0
                        .LohnTyp = 0
                        .LohnBetrag = 0
                    Case chkLhnTyp1.Checked
                        .LohnTyp = 1
                    Case chkLhnTyp2.Checked
                        .LohnTyp = 2
                    Case chkLhnTyp3.Checked
                        .LohnTyp = 3
                    Case Else
                        .LohnTyp = 1
                        ' The form is corrected as well, so that it matches the stored type 1.
                        chkLhnTyp1.Checked = True
                End Select

                .IsStfrZul = chkAddLhn1.Checked
                .IsMehrVerpfl = chkAddLhn2.Checked

            End With

        Catch Ex
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Shows _CrntData in the form, or a new default entry when it is Nothing. Setting the boxes
    ''' runs the check-changed handlers, which keep the groups exclusive and the labels in step.
    ''' </summary>
    Private Function DataFromClass() As Boolean
        Dim Ex As Exception
        Try

            DataFromClass = True


            If _CrntData Is Nothing Then _CrntData = New QuavitoPersonAddData01

            With _CrntData

                txtDteVon.Value = .DteVon
                txtDteBis.Value = .DteBis
                chkUnt.Checked = Not .IsUntern
                chkGering.Checked = .IsGering
                txtBtrMinKm.Value = .MinKmSchn

                'chkAbschlgTyp Auswerten

                chkAbTyp1.Checked = .AbschlagTyp <> 0
                Select Case True
                    ' Every type other than 0 checks chkAbTyp1 above. Those types set one of the
                    ' exclusive boxes, and the check-changed handler clears the other two.
                    Case .AbschlagTyp = 0
                        chkAbTyp1.Checked = False
                    Case .AbschlagTyp = 1
                        chkAbTyp2.Checked = True
                    Case .AbschlagTyp = 2
                        chkAbTyp4.Checked = True
                    Case .AbschlagTyp = 3
                        chkAbTyp5.Checked = True
                    Case Else
                        chkAbTyp2.Checked = True
                End Select
                chkAbTyp3.Checked = .IsAbschlgNetto

                txtBetrAb.Value = .Abschlag

                ' This is set before the pay-type boxes, so on LohnTyp 0 the zero written below
                ' overrides the stored amount.
                txtBetrLohn.Value = .LohnBetrag
                chkLhnTyp4.Checked = .IsLohnNetto

                'chkLohnTyp auswerten

                Select Case True
                    Case .LohnTyp = 0
                        txtBetrLohn.Value = 0
                        chkLhnTyp1.Checked = True
                    Case .LohnTyp = 1
                        chkLhnTyp1.Checked = True
                    Case .LohnTyp = 2
                        chkLhnTyp2.Checked = True
                    Case .LohnTyp = 3
                        chkLhnTyp3.Checked = True
                    Case Else
                        chkLhnTyp1.Checked = True
                End Select

                chkAddLhn1.Checked = .IsStfrZul
                chkAddLhn2.Checked = .IsMehrVerpfl

            End With

        Catch Ex
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Requires the pay right. It adds the form's entry to the collection and makes sure no two
    ''' periods overlap, resolving an overlap with the user's help. It may widen the person's
    ''' employment period to cover all entries. Only then does it save the collection and reload it.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Dim MsgTxt As String
        Dim MsgRes As MsgBoxResult
        Dim ErrIdx1 As Int32
        Dim ErrIdx2 As Int32
        Dim NormSaveData As Boolean
        Dim MinDte As Date
        Dim MaxDte As Date
        Dim DteOK As Boolean

        If Not _GtwAcc.HandleRight("FtClt\1.0\Drv\Std\PaymCmm") Then Exit Sub

        If Not DataToClass() Then
            MsgTxt = "Die Lohndaten konnten nicht gesichert werden."
            QuavitoMsgBox.ShowHint(Me, MsgTxt, "Fehler bei der Datenspeicherung", ucQuavitoMsg.SymbolMode.QuavitoCciMsgCross)
            Exit Sub
        End If

        ' The collection's Add reports success. On False nothing is checked or saved and the form
        ' keeps its values.
        If Not _AddDataCol.Add(_CrntData) Then
            MsgTxt = "Die Lohndaten konnten nicht übernommen werden."
            QuavitoMsgBox.ShowHint(Me, MsgTxt, "Fehler bei der Datenübernahme", ucQuavitoMsg.SymbolMode.QuavitoCciMsgCross)
            Exit Sub
        End If

        ErrIdx1 = -1
        ErrIdx2 = -1

        NormSaveData = False
        ' On an overlap, CheckTimeSpans returns the indexes of the two clashing entries through
        ' ErrIdx1 and ErrIdx2. The message shows both periods from those indexes.
        If _AddDataCol.CheckTimeSpans(ErrIdx1, ErrIdx2) Then
            NormSaveData = True
        Else
            MsgTxt = "Die Zeiträume zweier Einträge überschneiden sich. Sollen die Zeiträume angepaßt werden oder möchten Sie die Einträge verwerfen/ändern?" & vbNewLine & vbNewLine & _
                     "Zeitraum 1: " & _AddDataCol.Item(ErrIdx1).DteVon.ToString("dd/MM/yyyy") & " bis zum " & _AddDataCol.Item(ErrIdx1).DteBis.ToString("dd/MM/yyyy") & vbNewLine & _
                     "Zeitraum 2: " & _AddDataCol.Item(ErrIdx2).DteVon.ToString("dd/MM/yyyy") & " bis zum " & _AddDataCol.Item(ErrIdx2).DteBis.ToString("dd/MM/yyyy")

            MsgRes = QuavitoMsgBox.ShowInfo(Me, MsgTxt, "Verarbeitungshinweis", ucQuavitoMsg.SymbolMode.QuavitoCciMsgQuestion, _
                                        "anpassen", QuavitoCciButtonTypes.QuavitoCciButtonOK, _
                                        "ändern", QuavitoCciButtonTypes.QuavitoCciButtonNew, _
                                        "verwerfen", QuavitoCciButtonTypes.QuavitoCciButtonCancel)
            Select Case MsgRes
                Case MsgBoxResult.Yes 'Anpassen
                    ' The collection adjusts the two periods itself. If it cannot, the save stops
                    ' and the user is sent back to the date field.
                    If Not _AddDataCol.AdjustTimeSpans(ErrIdx1, ErrIdx2) Then
                        QuavitoMsgBox.ShowHint(Me, "Zeiträume konnten nicht angepaßt werden", "Verarbeitungshinweis", ucQuavitoMsg.SymbolMode.QuavitoCciMsgExclamation)
                        txtDteVon.Focus()
                        Exit Sub
                    Else
                        NormSaveData = True
                    End If

                Case MsgBoxResult.No ' Ändern
                    txtDteVon.Focus()
                    Exit Sub
                Case Else 'Verwerfen
                    ' The stored list is reloaded so the unsaved entry leaves the collection.
                    If _GtwAcc.GetPersAddDataList(_ParentPers.IDint32, True) Then
                        _AddDataCol = DirectCast(_GtwAcc.Result, QuavitoPersonAddData01Col)
                        If _AddDataCol Is Nothing Then _AddDataCol = New QuavitoPersonAddData01Col
                    End If
                    FillList()
                    _CrntData = Nothing
                    DataFromClass()
                    txtDteVon.Focus()
                    Exit Sub
            End Select
        End If

        If NormSaveData Then
            ' GetMinDate and GetMaxDate report through DteOK whether a date could be found. If
            ' either fails, the employment check is skipped and the save still goes ahead.
            MinDte = _AddDataCol.GetMinDate(DteOK)
            If DteOK Then
                MaxDte = _AddDataCol.GetMaxDate(DteOK)
                If DteOK Then
                    ' Dates whose year is 1900 or earlier, or 2100 or later, count as open and are
                    ' not compared. For example, with Eintritt on 01/03/2010, a MinDte of
                    ' 01/01/2010 triggers the question, but a MinDte in 1900 does not.
                    If (MinDte < _ParentPers.Eintritt And MinDte.Year > 1900) Or (MaxDte > _ParentPers.Austritt And MaxDte.Year < 2100) Then

                        MsgTxt = "Einer oder mehrere Einträge überschreiten den Beschäftigungszeitraum des Personals!" & vbNewLine & _
                                 "Soll der Beschäftigungszeitraum auf den Zeitraum" & vbNewLine & vbNewLine & _
                                 MinDte.ToString("dd/MM/yyyy") & " bis zum " & MaxDte.ToString("dd/MM/yyyy") & vbNewLine & vbNewLine & _
                                 "angepaßt werden?"

                        ' An open end date is shown as "<offen>" instead of a far-future date.
                        If MaxDte.Year > 2099 Then MsgTxt = "Einer oder mehrere Einträge überschreiten den Beschäftigungszeitraum des Personals!" & vbNewLine & _
                                                             "Soll der Beschäftigungszeitraum auf den Zeitraum" & vbNewLine & vbNewLine & _
                                                             MinDte.ToString("dd/MM/yyyy") & " bis zum <offen>" & vbNewLine & vbNewLine & _
                                                             "angepaßt werden?"


                        MsgRes = QuavitoMsgBox.ShowInfo(Me, MsgTxt, "Verarbeitungshinweis", ucQuavitoMsg.SymbolMode.QuavitoCciMsgQuestion, _
                                                    "anpassen", QuavitoCciButtonTypes.QuavitoCciButtonOK, _
                                                    "", QuavitoCciButtonTypes.QuavitoCciButtonNew, _
                                                    "ändern", QuavitoCciButtonTypes.QuavitoCciButtonNew)


                        ' Any answer other than Yes leaves the person unchanged, and NormSaveData
                        ' stays True, so the pay data is still saved.
                        If MsgRes = MsgBoxResult.Yes Then
                            ' The period is only ever widened. Eintritt moves earlier only for a
                            ' real date, while Austritt takes MaxDte even when MaxDte is an open
                            ' far-future date.
                            If _ParentPers.Eintritt > MinDte AndAlso MinDte.Year > 1900 Then
                                _ParentPers.Eintritt = MinDte
                            End If
                            If _ParentPers.Austritt < MaxDte Then
                                _ParentPers.Austritt = MaxDte
                            End If
                            ' If the person cannot be stored, the pay data is not saved either, so
                            ' the two never disagree in storage.
                            If _GtwAcc.SetPersData(_ParentPers) Then
                                NormSaveData = True
                            Else
                                QuavitoMsgBox.ShowHint(Me, "Geänderte Personaldaten konnten nicht gespeichert werden. Speichern der Lohndaten wird abgebrochen!", "Fehler bei der Datenspeicherung", ucQuavitoMsg.SymbolMode.QuavitoCciMsgAttention)
                                NormSaveData = False
                                txtDteVon.Focus()
                                Exit Sub
                            End If
                        End If
                    End If
                End If
            End If
        End If


        If NormSaveData Then
            ' The whole collection is written at once. After a successful write, the stored state
            ' is reloaded, the list is rebuilt and the form is cleared. If the write fails, the
            ' form and the collection stay as they are.
            If _GtwAcc.SetPersAddDataList(_AddDataCol) Then
                If _GtwAcc.GetPersAddDataList(_ParentPers.IDint32, True) Then
                    _AddDataCol = CType(_GtwAcc.Result, QuavitoPersonAddData01Col)
                End If

                FillList()

                _CrntData = Nothing
                DataFromClass()
                txtDteVon.Focus()
            End If
        End If

    End Sub

#End Region

    ''' <summary>
    ''' Discards the form's unsaved values after confirmation. Setting _CrntData to Nothing makes
    ''' DataFromClass show a new default entry, so the next save adds a new record.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        Dim MsgTxt As String
        Dim MsgRes As MsgBoxResult

        MsgTxt = "Beim Bereitstellen eines neuen Eintrages gehen alle zuvor gemachten, noch nicht gespeicherten, Änderungen verloren." & vbNewLine & vbNewLine & _
                 "Möchten Sie dennoch fortfahren?"

        MsgRes = QuavitoMsgBox.ShowYesNo(Me, MsgTxt, "Hinweis", ucQuavitoMsg.SymbolMode.QuavitoCciMsgInfo)

        If MsgRes = MsgBoxResult.Yes Then
            _CrntData = Nothing
            DataFromClass()
            txtDteVon.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Marks the selected entry deleted and saves the collection. The entry stays in storage with
    ''' IsDeleted set, and FillList then shows it struck through.
    ''' </summary>
    Private Sub btnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDel.Click
        Dim MsgTxt As String

        If Not _GtwAcc.HandleRight("FtClt\1.0\Drv\Std\PaymCmm") Then Exit Sub

        ' Only an entry picked from the list can be deleted; a new entry that has not been saved
        ' is not in the collection, so the click does nothing.
        If Not _AddDataCol.Contains(_CrntData) Then Exit Sub

        ' Current form values are written into the entry before the delete flag is set, so the
        ' saved record carries them.
        If Not DataToClass() Then
            MsgTxt = "Die Lohndaten konnten nicht zum Löschen vorgemerkt werden."
            QuavitoMsgBox.ShowHint(Me, MsgTxt, "Fehler bei der Datenspeicherung", ucQuavitoMsg.SymbolMode.QuavitoCciMsgCross)
            Exit Sub
        End If

        _CrntData.IsDeleted = True

        _AddDataCol.Add(_CrntData)

        If _GtwAcc.SetPersAddDataList(_AddDataCol) Then
            If _GtwAcc.GetPersAddDataList(_ParentPers.IDint32, True) Then
                _AddDataCol = CType(_GtwAcc.Result, QuavitoPersonAddData01Col)
            End If

            FillList()

            ' A fresh instance rather than Nothing. DataFromClass shows default values either way.
            _CrntData = New QuavitoPersonAddData01
            DataFromClass()
            txtDteVon.Focus()
        End If

    End Sub

#Region "Liste"

    ''' <summary>
    ''' Loads a clicked entry into the form for editing. Rows without an entry in Tag are ignored.
    ''' </summary>
    Private Sub LvwSel_QuavitoRowClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles LvwSel.QuavitoRowClicked
        Dim ADdata As QuavitoPersonAddData01

        If TypeOf (e.Row.Tag) Is QuavitoPersonAddData01 Then
            ADdata = DirectCast(e.Row.Tag, QuavitoPersonAddData01)
            If ADdata.IsDeleted Then
                QuavitoMsgBox.ShowHint("Gelöschte Einträge können nicht weiter bearbeitet werden", "Verarbeitungshinweis", ucQuavitoMsg.SymbolMode.QuavitoCciMsgExclamationRed)
            Else
                ' The form now edits the collection's own object, so a later save through btnOK
                ' updates this entry rather than a copy.
                _CrntData = DirectCast(e.Row.Tag, QuavitoPersonAddData01)
                DataFromClass()
                txtDteVon.Focus()
            End If

            ADdata = Nothing

        End If
    End Sub

    Private Sub LvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles LvwSel.QuavitoRowDoubleClicked

    End Sub

#End Region

End Class
