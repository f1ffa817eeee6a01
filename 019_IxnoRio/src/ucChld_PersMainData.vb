Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal

''' <summary>
''' Page "Allgemeine Daten" of the driver screen (ucStdPers2): shows the main data of one person and
''' saves them through the gateway. A person item without a database key is a new person.
''' </summary>
Public Class ucChld_PersMainData

    Private Shared ReadOnly DateMin As Date = #1/1/1900#
    Private Shared ReadOnly DateMax As Date = #1/1/2100#

    Friend _GtwAcc As QuavitoGateWayAccess
    ''' <summary>The person shown; Nothing shows empty fields for a new person.</summary>
    Protected _Item As TmxPersonItem

    ''' <summary>Raised after the gateway stored the person.</summary>
    Public Event QuavitoDataSaved(ByVal Sender As Object, ByVal SavedItem As TmxPersonItem)

    Public Sub New()
        InitializeComponent()
        cmbSex.Items.AddRange(New Object() {"keine Angabe", "Herr", "Frau"})
    End Sub

    Friend Function QuavitoInitCtrl(ByVal GtwAcc As QuavitoGateWayAccess, ByVal Item As TmxPersonItem) As Boolean
        _GtwAcc = GtwAcc
        If _GtwAcc IsNot Nothing Then FillNations(_GtwAcc.ListOfNations)
        Return ShowItem(Item)
    End Function

    ''' <summary>Fills the nation list; each entry is a selection item whose IDint32 is the nation key.</summary>
    Protected Sub FillNations(ByVal Nations As TmxSelectionItemCollection)
        cmbNat.Items.Clear()
        If Nations Is Nothing Then Exit Sub
        For Each Itm As QuavitoSelectionItem In Nations
            cmbNat.Items.Add(Itm)
        Next
    End Sub

    Protected Function ShowItem(ByVal Item As TmxPersonItem) As Boolean
        Try
            _Item = Item
            Dim Itm As TmxPersonItem = Item
            If Itm Is Nothing Then Itm = New TmxPersonItem
            txtPersNr.Text = If(Itm.PersNr = 0, String.Empty, Itm.PersNr.ToString)
            cmbSex.SelectedIndex = If(Itm.Sex >= 0 AndAlso Itm.Sex < cmbSex.Items.Count, Itm.Sex, 0)
            txtTitel.Text = Itm.Titel
            txtNachname.Text = Itm.Nachname
            txtVornamen.Text = Itm.Vornamen
            txtRufname.Text = Itm.Rufname
            SetDate(dtpGebDat, Itm.GebDat)
            txtGebOrt.Text = Itm.GebOrt
            txtGebName.Text = Itm.GebName
            cmbNat.SelectedIndex = -1
            For Idx As Integer = 0 To cmbNat.Items.Count - 1
                If CType(cmbNat.Items(Idx), QuavitoSelectionItem).IDint32 = Itm.fkNat Then cmbNat.SelectedIndex = Idx
            Next
            SetDate(dtpEintritt, Itm.Eintritt)
            SetDate(dtpAustritt, Itm.Austritt)
            txtStPflID.Text = Itm.StPflID
            txtSvNr.Text = Itm.SvNr
            txtBem.Text = Itm.Bem
            lblTitle.Text = If(Item Is Nothing OrElse Item.IDint32 <= 0, "Neues Personal", String.Concat("Allgemeine Daten: ", Itm.Nachname, ", ", Itm.Vornamen))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The shown person with the entries of the page, or Nothing (after a message) when the last
    ''' name or the personal number is missing or the number is not a whole number.
    ''' </summary>
    Protected Function ItemFromFields() As TmxPersonItem
        Dim Nr As Integer
        If txtNachname.Text.Trim.Length = 0 OrElse Not Integer.TryParse(txtPersNr.Text.Trim, Nr) Then
            MsgBox("Bitte Personal-Nr. und Nachname angeben.", MsgBoxStyle.Exclamation, "Personaldaten")
            Return Nothing
        End If
        Dim Itm As TmxPersonItem = If(_Item Is Nothing, New TmxPersonItem, _Item.MyClone)
        With Itm
            .PersNr = Nr
            .Sex = Math.Max(cmbSex.SelectedIndex, 0)
            .Titel = txtTitel.Text.Trim
            .Nachname = txtNachname.Text.Trim
            .Vornamen = txtVornamen.Text.Trim
            .Rufname = txtRufname.Text.Trim
            .GebDat = If(dtpGebDat.Checked, dtpGebDat.Value.Date, DateMin)
            .GebOrt = txtGebOrt.Text.Trim
            .GebName = txtGebName.Text.Trim
            If cmbNat.SelectedItem IsNot Nothing Then .fkNat = CType(cmbNat.SelectedItem, QuavitoSelectionItem).IDint32
            .Eintritt = If(dtpEintritt.Checked, dtpEintritt.Value.Date, DateMin)
            .Austritt = If(dtpAustritt.Checked, dtpAustritt.Value.Date, DateMax)
            .StPflID = txtStPflID.Text.Trim
            .SvNr = txtSvNr.Text.Trim
            .Bem = txtBem.Text.Trim
        End With
        Return Itm
    End Function

    ''' <summary>Stores the person through the gateway and reports it saved.</summary>
    Protected Overridable Sub SaveItem(ByVal Item As TmxPersonItem)
        If _GtwAcc Is Nothing Then Exit Sub
        If _GtwAcc.SetPersData(Item) Then
            _Item = Item
            RaiseEvent QuavitoDataSaved(Me, Item)
        Else
            MsgBox("Die Personaldaten konnten nicht gespeichert werden.", MsgBoxStyle.Exclamation, "Personaldaten")
        End If
    End Sub

    Private Shared Sub SetDate(ByVal Dtp As DateTimePicker, ByVal Value As Date)
        Dtp.Checked = Value > DateMin AndAlso Value < DateMax
        If Dtp.Checked Then Dtp.Value = Value Else Dtp.Value = Now.Date
    End Sub

    Private Sub btnSave_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnSave.QuavitoCtrlEvent
        Dim Itm As TmxPersonItem = ItemFromFields()
        If Itm IsNot Nothing Then SaveItem(Itm)
    End Sub

End Class
