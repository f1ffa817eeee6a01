' A user control that edits one special booking record, with trip start and destination, guest
' name, cost centre, waiting time and payment details, and converts it to and from a text line
' through TmxSpecialBookData. The hosting code must hand in the two combo boxes through CmbZhlg
' and CmbArt before data is read or loaded. Otherwise the reference inside the Try block fails and
' the methods return an empty string or False. The payment combo's selection decides which card
' and Brf fields are visible.
Option Explicit On
Option Strict On
Imports Weltenor.Common.Gui
Public Class ucChld_PrsData
    Implements IQuavitoGuiBaseMemberOld

    '-----------------------------------------------------------------------------

    Private _KeyDownHdl As KeyEventHandler = AddressOf KeyDownHandling

    WithEvents _cmbArt As ccQuavitoCombo
    WithEvents _cmbZhlg As ccQuavitoCombo

    Private _BearbJahr As Integer = Now.Year

    '-----------------------------------------------------------------------------

    Public Event QuavitoCtrlEvent( _
            ByVal sender As Object, _
            ByVal ea As QuavitoGuiCommonEventArgsOld) Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent

    '-----------------------------------------------------------------------------

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        txtAbl.WorkYear = 0 ' a card runs out in a later year

        ' Setting BackColor to Color.Transparent throws unless this style is enabled first, so
        ' these two steps must stay in this order.
        SetStyle(ControlStyles.SupportsTransparentBackColor, True)

        BackColor = Color.Transparent

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    '-----------------------------------------------------------------------------------------

    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As KeyEventArgs)

    End Sub

    ''' <summary>
    ''' Focus that lands on the user control itself is passed on to the start field, so typing
    ''' begins there.
    ''' </summary>
    Private Sub ucChld_BFData_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus
        txtStart.Focus()

    End Sub

    Private Sub ucChld_PFData_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only direct children receive the key handler. Controls nested inside containers are not
        ' walked.
        For Each ctrl As Control In Me.Controls
            QuavitoGuiHelper.StepHandlerControling(ctrl, Nothing, _KeyDownHdl, True)

        Next

    End Sub

    Friend WriteOnly Property BearbJahr() As Integer
        Set(ByVal value As Integer)
            _BearbJahr = value

        End Set
    End Property

    ''' <summary>
    ''' Because _cmbZhlg is declared WithEvents, assigning a combo here also attaches the
    ''' SelectedIndexChanged handler below to it.
    ''' </summary>
    Friend WriteOnly Property CmbZhlg() As ccQuavitoCombo
        Set(ByVal value As ccQuavitoCombo)
            _cmbZhlg = value

        End Set
    End Property

    Friend WriteOnly Property CmbArt() As ccQuavitoCombo
        Set(ByVal value As ccQuavitoCombo)
            _cmbArt = value

        End Set
    End Property

    Friend Sub Clear()
        Try
            ' Only direct children that are TextBox instances are emptied. Other controls and the
            ' externally supplied combos keep their values.
            For Each ctrl As Windows.Forms.Control In Me.Controls
                If TypeOf ctrl Is TextBox Then
                    DirectCast(ctrl, TextBox).Clear()
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Private Sub _cmbZhlg_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmbZhlg.SelectedIndexChanged
        Try
            ' The index chooses which field group is shown. For example, index 3 shows the expiry
            ' and card-number fields and hides the Brf field. Case Else also covers -1, when
            ' nothing is selected, and hides everything.
            Select Case _cmbZhlg.SelectedIndex
                Case 0, 1 '01-Bar, 02-Scheck
                    lblBrf.Visible = False
                    txtBrf.Visible = False
                    lblAbl.Visible = False
                    txtAbl.Visible = False
                    lblKnr.Visible = False
                    txtKnr.Visible = False

                Case 2, 3, 4, 5 '03-Toscana-Card, 04-Dexter, 05-MasterCard, 06-Visacard
                    lblBrf.Visible = False
                    txtBrf.Visible = False
                    lblAbl.Visible = True
                    txtAbl.Visible = True
                    lblKnr.Visible = True
                    txtKnr.Visible = True

                Case 6, 7 '07-Amex, 08-Hotelrechnung
                    lblBrf.Visible = True
                    txtBrf.Visible = True
                    lblAbl.Visible = False
                    txtAbl.Visible = False
                    lblKnr.Visible = False
                    txtKnr.Visible = False

                Case Else
                    lblBrf.Visible = False
                    txtBrf.Visible = False
                    lblAbl.Visible = False
                    txtAbl.Visible = False
                    lblKnr.Visible = False
                    txtKnr.Visible = False

            End Select

        Catch ex As Exception
        End Try

    End Sub

    Friend Function QuavitoGetData() As String
        Try
            Dim rsltObj As New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData

            rsltObj.BRFNr = txtBrf.Text
            rsltObj.Kostenstelle = txtKst.Text
            rsltObj.FahrtBeginn = txtStart.Text
            rsltObj.FahrtZiel = txtZiel.Text
            rsltObj.Kartenablauf = txtAbl.Text
            rsltObj.NameFahrGast = txtGast.Text
            rsltObj.Kartennummer = txtKnr.Text
            ' The waiting time is stored as whole seconds. For example, 1 min 30 s becomes 90, and
            ' CInt rounds any fraction.
            rsltObj.Wartezeit = CInt(txtWarte.Value.TotalSeconds)
            ' The raw SelectedIndex is stored, so -1 is written when nothing is selected. The
            ' visible text is saved alongside it.
            rsltObj.ZahlartID = _cmbZhlg.SelectedIndex
            rsltObj.Zahlart = _cmbZhlg.Text
            rsltObj.ArtIDx = _cmbArt.SelectedIndex

            QuavitoGetData = rsltObj.ToDataLine(True)
            rsltObj = Nothing
        Catch ex As Exception
            ' Any failure, including combos that were never assigned, yields an empty string
            ' instead of an exception.
            Return String.Empty
        End Try

    End Function

    Friend Function QuavitoSetData(ByVal DataString As String) As Boolean
        Try
            QuavitoSetData = False
            Dim objSR As New IO.StringReader(DataString)
            Dim tmpLine As String = Nothing

            Do
                tmpLine = objSR.ReadLine
                If Not String.IsNullOrEmpty(tmpLine) Then
                    ' The prefix match is case-insensitive. Lines without this prefix, and empty
                    ' lines, are skipped while reading continues.
                    If tmpLine.ToLower.StartsWith("bkdtaspecial_v01:") Then
                        Dim bkDta As New Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement.TmxSpecialBookData
                        If bkDta.FromDataLine(tmpLine) Then
                            txtBrf.Text = bkDta.BRFNr
                            txtKst.Text = bkDta.Kostenstelle
                            txtStart.Text = bkDta.FahrtBeginn
                            txtZiel.Text = bkDta.FahrtZiel
                            txtAbl.Text = bkDta.Kartenablauf
                            txtGast.Text = bkDta.NameFahrGast
                            txtKnr.Text = bkDta.Kartennummer
                            ' This restores the seconds saved by QuavitoGetData. For example, 90
                            ' becomes 00:01:30.
                            txtWarte.Value = New TimeSpan(0, 0, bkDta.Wartezeit)
                            _cmbArt.SelectedIndex = bkDta.ArtIDx
                            ' Setting this index raises SelectedIndexChanged, so field visibility
                            ' follows the loaded payment type.
                            _cmbZhlg.SelectedIndex = bkDta.ZahlartID
                            QuavitoSetData = True
                        Else
                            ' A matching line that fails to parse stops the load at once. Fields
                            ' already shown stay unchanged.
                            QuavitoSetData = False
                            Exit Function
                        End If
                        ' Clearing tmpLine ends the loop, so only the first matching line is
                        ' applied. Without a matching line, reading continues until ReadLine
                        ' returns Nothing, and the result stays False.
                        tmpLine = Nothing
                        bkDta = Nothing
                    End If
                End If
            Loop While Not tmpLine Is Nothing
        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
