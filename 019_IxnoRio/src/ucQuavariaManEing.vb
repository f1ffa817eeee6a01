' Implements a form panel for entering or editing one cash book posting: date, receipt number,
' text, an income or an expense amount, a contra account and a VAT rate. The caller first calls
' InitLists to hand over the gateway and the cash book, then either loads an existing posting with
' TmxSetData or starts from TmxClear. While the user types, Validating handlers resolve the contra
' account number through the gateway's account list and expand "/n" text shortcuts from its text
' list. On OK or cancel the control raises TmxCtrlEvent, during which the caller reads the result
' with TmxGetData, and then clears itself. TmxGetData writes the fields back through SetData,
' which places the cash book and the contra account on the debit (Soll) or credit (Haben) side
' according to the book's EingSoll flag.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc

Public Class ucQuavariaManEing
#Region "initialisation"
    Inherits UserControl
    Implements ITmxGuiBaseMemberOld
    ''' <summary>
    ''' Set only by InitLists; TmxSetData and both Validating handlers read its account and text
    ''' lists through it, so InitLists has to run before any posting is loaded or an account or text
    ''' is entered.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    Private _FirstCall As Boolean = False
    ''' <summary>
    ''' Set while code itself writes the amount fields, so tmxDecBtr_TextChanged does not clear the
    ''' other amount in response.
    ''' </summary>
    Private _IsIntern As Boolean = False
    ''' <summary>
    ''' Set by the caller through TmxLastDate; TmxClear reuses it as the date of the next entry.
    ''' </summary>
    Private _LastDate As Date
    ''' <summary>
    ''' The posting being edited; Nothing means a new entry, for which SetData creates an item with
    ''' ID -1.
    ''' </summary>
    Private _CrntItem As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaBookItem
    Private _CrntBook As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto
    Private _VatItemCol As Weltenor.Common.DataAcc.DataTransportClasses.Misc.TmxVatDataItemCol

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

#End Region

#Region "Events"
    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent
#End Region

#Region "Properties"
    ''' <summary>
    ''' The cash book being posted to; SetData refuses to build a posting without it, and its
    ''' EingSoll flag decides which side income goes to.
    ''' </summary>
    Public Property TmxCrntKto As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto
        Get
            Return Me._CrntBook
        End Get
        Set(ByVal value As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto)
            Me._CrntBook = value
        End Set
    End Property
    Friend Property TmxLastDate As Date
        Get
            Return Me._LastDate
        End Get
        Set(ByVal value As Date)
            Me._LastDate = value
        End Set
    End Property
#End Region

#Region "Interface"
    ''' <summary>
    ''' Besides storing the gateway and book, hands the gateway's work year to the date field.
    ''' </summary>
    Friend Function InitLists(GtwAcc As TmxGateWayAccess, Buch As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto) As Boolean
        Me._GtwAcc = GtwAcc
        Me._CrntBook = Buch
        tmxTxtDte.WorkYear = GtwAcc.WorkYear
    End Function

    Friend Function TmxGetData() As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaBookItem
        ' SetData may stop at a message box without writing anything; the result is then Nothing
        ' for a new entry, or the loaded posting with its old values.
        SetData()
        Return _CrntItem?.MyClone
    End Function

    Friend Function TmxSetData(ByVal Itm As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaBookItem) As Boolean
        ' The control works on the MyClone result, and TmxGetData hands out another one.
        Me._CrntItem = Itm.MyClone
        TmxSetData = True

        If _CrntItem IsNot Nothing Then
            Try
                ' Suppresses the cross-clearing of the amount fields, so writing SollB and HabenB
                ' one after the other does not zero the first.
                _IsIntern = True
                With Me._CrntItem
                    tmxTxtDte.Value = .DatBuch.Date
                    tmxTxtBlg.Text = .Beleg
                    tmxTxtBTxt.Text = .BText
                    ' With EingSoll the income is shown from SollB, otherwise from HabenB. The
                    ' contra account is read from the side that is not the cash book.
                    If _CrntBook.EingSoll Then
                        tmxDecEin.Value = .SollB
                        tmxDecAus.Value = .HabenB
                        If .KtoIdS = _CrntBook.ID Then
                            tmxIntGKTO.Value = .KtoNrH
                            tmxIntGKTO.Tag = _GtwAcc.ListCashAccnts.GetKontoByID(.KtoIdH)
                            lblKtoInfo.Text = .KtoBezH
                        Else
                            tmxIntGKTO.Value = .KtoNrS
                            tmxIntGKTO.Tag = _GtwAcc.ListCashAccnts.GetKontoByID(.KtoIdS)
                            lblKtoInfo.Text = .KtoBezS
                        End If
                    Else
                        tmxDecEin.Value = .HabenB
                        tmxDecAus.Value = .SollB
                        tmxIntGKTO.Value = .KtoNrS
                        If .KtoIdS = _CrntBook.ID Then
                            tmxIntGKTO.Value = .KtoNrH
                            tmxIntGKTO.Tag = _GtwAcc.ListCashAccnts.GetKontoByID(.KtoIdH)
                            lblKtoInfo.Text = .KtoBezH
                        Else
                            tmxIntGKTO.Value = .KtoNrS
                            tmxIntGKTO.Tag = _GtwAcc.ListCashAccnts.GetKontoByID(.KtoIdS)
                            lblKtoInfo.Text = .KtoBezS
                        End If
                    End If
                    tmxDecMwst.Value = .MwStSatz
                End With
            Catch ex As Exception
                ' Fields written before the exception keep their new values; the flag is still
                ' reset in Finally.
                TmxSetData = False
            Finally
                _IsIntern = False
            End Try
        End If
        ' Focus goes to the date whether or not loading succeeded.
        tmxTxtDte.Focus()
    End Function

    Friend Sub TmxClear()
        tmxTxtBlg.Text = String.Empty
        tmxTxtBTxt.Text = String.Empty
        tmxDecAus.Value = 0D
        tmxDecEin.Value = 0D
        tmxDecMwst.Value = 0D
        ' SetData copies this Tag into MwStIdX, so a cleared panel posts with index 0.
        tmxDecMwst.Tag = 0
        tmxIntGKTO.Value = 0
        tmxIntGKTO.Tag = Nothing
        ' Dropping the item makes the next SetData create a new posting instead of changing the
        ' previous one.
        _CrntItem = Nothing
        ' A Date never assigned has year 1, so any year up to 2000 counts as no remembered date:
        ' the date field is emptied and focused; otherwise the last date is kept and the user
        ' starts at the receipt number.
        If _LastDate.Year > 2000 Then
            tmxTxtDte.Value = _LastDate
            tmxTxtBlg.Focus()
        Else
            tmxTxtDte.Value = tmxTxtDte.EmptyDate
            tmxTxtDte.Focus()
        End If
    End Sub
#End Region

#Region "private Fields"
    ''' <summary>
    ''' Checks book, amount and contra account in that order, showing a message and focusing the
    ''' field at the first failure, and only then writes the fields into _CrntItem.
    ''' </summary>
    Private Sub SetData()
        If _CrntBook Is Nothing Then
            MsgBox("Es wurde kein Buch festgelegt!", MsgBoxStyle.Exclamation, "Buchen nicht möglich!")
            Return
        End If
        ' Only amounts above zero are placed on a side below; a negative value passes this check
        ' but fills neither block.
        If tmxDecAus.Value = 0D And tmxDecEin.Value = 0D Then
            MsgBox("Buchungen ohne Betrag sind nicht zulässig!", MsgBoxStyle.Information, "Buchen nicht möglich!")
            tmxDecEin.Focus()
            Return
        End If
        Dim GtoSel As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto = Nothing
        ' Only the account object in the Tag counts; tmxIntGKTO_Validating sets it together with
        ' the number, and a number typed without validation is not enough.
        If tmxIntGKTO.Tag Is Nothing Then
            MsgBox("Es wurde noch kein Gegenkonto festgelegt!", MsgBoxStyle.Information, "Buchen nicht möglich!")
            tmxIntGKTO.Focus()
            Return
        Else
            If TypeOf (tmxIntGKTO.Tag) Is Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto Then
                GtoSel = CType(tmxIntGKTO.Tag, Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto)
            End If
        End If
        If _CrntItem Is Nothing Then
            _CrntItem = New Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaBookItem
            _CrntItem.ID = -1
        End If
        With _CrntItem
            .DatBuch = tmxTxtDte.Value.Date
            .Beleg = tmxTxtBlg.Text
            .BText = tmxTxtBTxt.Text
            .MwStSatz = tmxDecMwst.Value
            .MwStIdX = CInt(tmxDecMwst.Tag)
            ' Both sides are reset first, so an edited posting whose amount moved between income and
            ' expense keeps no amount or tax of its old side.
            .SollB = 0D
            .HabenB = 0D
            .USt = 0D
            .VSt = 0D

            ' tmxDecBtr_TextChanged keeps at most one of the two amounts non-zero when the user
            ' types, so normally just one of the next two blocks runs.
            If tmxDecEin.Value > 0D Then
                If _CrntBook.EingSoll Then
                    .KtoBezS = _CrntBook.KtoBez
                    .KtoIdS = _CrntBook.ID
                    .KtoNrS = _CrntBook.KtoNr
                    .KtoDtvS = _CrntBook.DatevKto
                    .KtoBezH = GtoSel.KtoBez
                    .KtoIdH = GtoSel.ID
                    .KtoNrH = GtoSel.KtoNr
                    .KtoDtvH = GtoSel.DatevKto
                    .SollB = tmxDecEin.Value
                    ' Tax is taken out of the gross amount: 119.00 at 19 % gives 119 - 119/119*100
                    ' = 19.00; 10.00 at 19 % gives 10 - 8.4034 = 1.5966, rounded to 1.60. A rate
                    ' of 0 yields 0.
                    .USt = Math.Round(.SollB - ((.SollB / (100D + .MwStSatz)) * 100D), 2)
                    ' QuellFeld 1 goes with SollB and USt, 3 with HabenB and VSt, in all four
                    ' cases of this method.
                    .QuellFeld = 1
                Else
                    .KtoBezH = _CrntBook.KtoBez
                    .KtoIdH = _CrntBook.ID
                    .KtoNrH = _CrntBook.KtoNr
                    .KtoDtvH = _CrntBook.DatevKto
                    .KtoBezS = GtoSel.KtoBez
                    .KtoIdS = GtoSel.ID
                    .KtoNrS = GtoSel.KtoNr
                    .KtoDtvS = GtoSel.DatevKto
                    .HabenB = tmxDecEin.Value
                    .VSt = Math.Round(.HabenB - ((.HabenB / (100D + .MwStSatz)) * 100D), 2)
                    .QuellFeld = 3
                End If
            End If
            ' An expense mirrors income: the cash book takes the side income would give the contra
            ' account, and the amount, tax field and QuellFeld follow that side.
            If tmxDecAus.Value > 0D Then
                If _CrntBook.EingSoll Then
                    .KtoBezH = GtoSel.KtoBez
                    .KtoIdH = GtoSel.ID
                    .KtoNrH = GtoSel.KtoNr
                    .KtoDtvH = GtoSel.DatevKto
                    .KtoBezS = _CrntBook.KtoBez
                    .KtoIdS = _CrntBook.ID
                    .KtoNrS = _CrntBook.KtoNr
                    .KtoDtvS = _CrntBook.DatevKto
                    .HabenB = tmxDecAus.Value
                    .QuellFeld = 3
                    .VSt = Math.Round(.HabenB - ((.HabenB / (100D + .MwStSatz)) * 100D), 2)
                Else
                    .KtoBezS = GtoSel.KtoBez
                    .KtoIdS = GtoSel.ID
                    .KtoNrS = GtoSel.KtoNr
                    .KtoDtvS = GtoSel.DatevKto
                    .KtoBezH = _CrntBook.KtoBez
                    .KtoIdH = _CrntBook.ID
                    .KtoNrH = _CrntBook.KtoNr
                    .KtoDtvH = _CrntBook.DatevKto
                    .SollB = tmxDecAus.Value
                    .QuellFeld = 1
                    .USt = Math.Round(.SollB - ((.SollB / (100D + .MwStSatz)) * 100D), 2)
                End If
            End If
        End With
    End Sub

#End Region
    Private Sub tmxIntGKTO_Leave(sender As Object, e As System.EventArgs) Handles tmxIntGKTO.Leave
    End Sub

    Private Sub tmxIntGKTO_Validated(sender As Object, e As System.EventArgs) Handles tmxIntGKTO.Validated
    End Sub

    ''' <summary>
    ''' Income and expense are mutually exclusive: entering a non-zero value in one zeroes the
    ''' other, and a zero entry leaves the other unchanged. The flag keeps that zeroing from
    ''' re-entering this handler through the other field's TextChanged.
    ''' </summary>
    Private Sub tmxDecBtr_TextChanged(sender As Object, e As System.EventArgs) Handles tmxDecEin.TextChanged, tmxDecAus.TextChanged

        If _IsIntern = False Then
            Try
                _IsIntern = True
                If sender.Equals(tmxDecEin) Then
                    If tmxDecEin.Value <> 0D Then
                        tmxDecAus.Value = 0D

                    End If
                Else
                    If tmxDecAus.Value <> 0D Then
                        tmxDecEin.Value = 0D

                    End If
                End If
            Catch ex As Exception
            Finally
                ' Exceptions are swallowed, but the flag is always reset so later typing still
                ' clears the opposite amount.
                _IsIntern = False
            End Try
        End If
    End Sub


    ''' <summary>
    ''' The button's own event, which a click and Enter raise, raises the OK or cancel event and then
    ''' clears the panel. RaiseEvent runs the handlers before this clear, so a listener has to call
    ''' TmxGetData inside its handler, while the fields still hold the entry.
    ''' </summary>
    Private Sub tmxBtnOK_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnOK.QuavitoCtrlEvent, tmxBtnStrn.QuavitoCtrlEvent
        ' Only tmxBtnOK raises TmxOK; every other sender, here tmxBtnStrn, raises TmxCancel.
        If Sender.Equals(tmxBtnOK) Then
            RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.TmxOK))
        Else
            RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.TmxCancel))
        End If
        TmxClear()
    End Sub

    Private Sub ucQuavariaManEing_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' Return or Execute on a focused OK or cancel button triggers that button as a click
        ' would; SuppressKeyPress keeps the key from being processed further.
        If e.KeyCode = Keys.Return Or e.KeyCode = Keys.Execute Then
            If tmxBtnOK.Focused Then
                e.SuppressKeyPress = True
                tmxBtnOK.QuavitoClickExtern()
            End If
            If tmxBtnStrn.Focused Then
                e.SuppressKeyPress = True
                tmxBtnStrn.QuavitoClickExtern()
            End If
        End If
    End Sub

    Private Sub tmxTxtBTxt_Validated(sender As Object, e As System.EventArgs) Handles tmxTxtBTxt.Validated
    End Sub

    ''' <summary>
    ''' A positive number is looked up in the account list; an unknown number, or none at all, opens
    ''' the selection dialog preloaded with the typed value. The event is never cancelled, so focus
    ''' always leaves the field.
    ''' </summary>
    Private Sub tmxIntGKTO_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles tmxIntGKTO.Validating
        Dim ktSel As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaKonto = Nothing
        If tmxIntGKTO.Value > 0 Then
            ' For example 1200 that exists sets number, Tag and label directly; 9999 that does not
            ' exist opens FrmKtoSel.
            ktSel = _GtwAcc.ListCashAccnts.GetKontoByKtoNr(tmxIntGKTO.Value)
            If ktSel Is Nothing Then
                'keine Kontonummer gefunden: Auswahl-Drop-Down
                Dim frmVal As New FrmKtoSel
                frmVal.QuavitoShowDialog(Me, _GtwAcc.ListCashAccnts, tmxIntGKTO.Value)
                If frmVal.DialogResult = Windows.Forms.DialogResult.OK Then
                    tmxIntGKTO.Value = frmVal.QuavitoKtoResult.KtoNr
                    ' The Tag holds the chosen account object, which SetData uses as contra
                    ' account.
                    tmxIntGKTO.Tag = frmVal.QuavitoKtoResult
                    lblKtoInfo.Text = frmVal.QuavitoKtoResult.KtoBez
                    tmxBtnOK.Focus()
                Else
                    ' Cancelling the dialog removes the account, so SetData will refuse the
                    ' posting until one is chosen.
                    tmxIntGKTO.Value = 0
                    tmxIntGKTO.Tag = Nothing
                    lblKtoInfo.Text = "kein Konto!"
                End If
            Else
                tmxIntGKTO.Value = ktSel.KtoNr
                tmxIntGKTO.Tag = ktSel
                lblKtoInfo.Text = ktSel.KtoBez
            End If
        Else
            Dim frmVal As New FrmKtoSel
            frmVal.QuavitoShowDialog(Me, _GtwAcc.ListCashAccnts, tmxIntGKTO.Value)
            If frmVal.DialogResult = Windows.Forms.DialogResult.OK Then
                tmxIntGKTO.Value = frmVal.QuavitoKtoResult.KtoNr
                tmxIntGKTO.Tag = frmVal.QuavitoKtoResult
                lblKtoInfo.Text = frmVal.QuavitoKtoResult.KtoBez
                tmxBtnOK.Focus()
            Else
                tmxIntGKTO.Value = 0
                tmxIntGKTO.Tag = Nothing
                lblKtoInfo.Text = "kein Konto!"
            End If
        End If

    End Sub

    ''' <summary>
    ''' A text of "/" followed by a positive number, for example "/12", is replaced by stored text
    ''' 12 together with its amounts, VAT rate and, if it names one that exists, its contra account.
    ''' Any other text, a zero, negative or non-numeric number, or an unknown ID leaves the entry as
    ''' typed.
    ''' </summary>
    Private Sub tmxTxtBTxt_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles tmxTxtBTxt.Validating
        Try
            Dim Idx As Integer = 0
            Dim BTxtFnd As Weltenor.Common.DataAcc.DataTransportClasses.Kasse.TmxQuavariaBtxtItem = Nothing
            Dim txVal As String = tmxTxtBTxt.Text.Trim
            If txVal.StartsWith("/") Then
                If Int32.TryParse(txVal.Substring(1), Idx) Then
                    If Idx > 0 Then
                        BTxtFnd = _GtwAcc.ListCashBText.GetBTextByID(Idx)
                        If BTxtFnd IsNot Nothing Then
                            tmxTxtBTxt.Text = BTxtFnd.BText
                            ' Income is written before expense, so with tmxDecBtr_TextChanged
                            ' active both amounts go through the same cross-clearing as typed
                            ' values.
                            tmxDecEin.Value = BTxtFnd.Eingang
                            tmxDecAus.Value = BTxtFnd.Ausgang
                            tmxDecMwst.Value = BTxtFnd.MwStSatz
                            ' With no account ID, or one not found in the list, the contra account
                            ' already entered stays.
                            If BTxtFnd.KtoID > 0 Then
                                Dim gkt = _GtwAcc.ListCashAccnts.GetKontoByID(BTxtFnd.KtoID)
                                If gkt IsNot Nothing Then
                                    tmxIntGKTO.Tag = gkt
                                    tmxIntGKTO.Value = gkt.KtoNr
                                    lblKtoInfo.Text = gkt.KtoBez
                                End If
                            End If
                            ' FokusFeld 1 to 7 moves focus to the field of the text screen's focus box
                            ' (ucQuavariaBtxt: Datum, Buchungstext, Einnahme, Ausgabe, Konto, MwSt,
                            ' Übernehmen). Any other value leaves focus where the validation puts it.
                            Select Case BTxtFnd.FokusFeld
                                Case 1
                                    tmxTxtDte.Focus()
                                Case 2
                                    tmxTxtBTxt.Focus()
                                Case 3
                                    tmxDecEin.Focus()
                                Case 4
                                    tmxDecAus.Focus()
                                Case 5
                                    tmxIntGKTO.Focus()
                                Case 6
                                    tmxDecMwst.Focus()
                                Case 7
                                    tmxBtnOK.Focus()
                            End Select
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub
End Class
