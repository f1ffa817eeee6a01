' A user control holds the txtBrf, txtKst, txtStart and txtZiel text boxes and two combo boxes
' supplied by the host, and converts their values to and from one text line through
' QuavitoSpecialBookData. The host must assign both combos through CmbArt and CmbZhlg before it
' calls QuavitoGetData or QuavitoSetData, because both methods read them. Key presses in child
' controls are routed back to this control's own KeyDown handling. The selection in _cmbZhlg
' decides whether txtBrf and its label are shown.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports Nortezo.Prod.Gmbh.Ks.Lib.KsCmnHlp20.KsCmnLib
Imports Nortezo.Prod.Gmbh.Ks.Lib.KsCmnHlp20.KsCmnLib._01_Base.KsLibMsgBase

Imports Weltenor.Common.Gui
Imports Weltenor.Common.Gui.QuavitoGuiHelper
Imports Weltenor.Common.Gui._01_Base.QuavitoGuiBase
Imports Weltenor.Common.Gui._01_Base.QuavitoGuiLib
Imports Weltenor.Common.DataAcc.DataTransportClasses
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement

Public Class ucChld_BFData
    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld

#Region "Declarations"

    ''' <summary>
    ''' Every child control shares this one handler instance, so all their key events go to
    ''' KeyDownHandling.
    ''' </summary>
    Private _KeyDownHdl As New KeyEventHandler(AddressOf KeyDownHandling)

    Private WithEvents _cmbArt As ccQuavitoCombo

    Private WithEvents _cmbZhlg As ccQuavitoCombo

    Private _BearbJahr As Integer = Now.Year

#End Region

    Public Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent


#Region "Gui-Events"

    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)

        ' Raises the child's key event again as this control's own KeyDown, so the host sees keys
        ' pressed in any child.
        Me.OnKeyDown(e)

    End Sub

    Private Sub ucChld_BFData_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.GotFocus

        ' When the user control itself gets focus, it passes the focus on to txtStart.
        txtStart.Focus()

    End Sub

    Private Sub ucChld_BFData_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        Dim ctrlCol As System.Windows.Forms.Control.ControlCollection = Me.Controls

        For Each ctrl As Windows.Forms.Control In ctrlCol
            ' Only direct children are passed here, each together with the shared key handler.
            StepHandlerControling(ctrl, Nothing, _KeyDownHdl, True)
        Next
    End Sub

#End Region

#Region "Properties"

    Friend WriteOnly Property BearbJahr() As Integer
        Set(ByVal value As Integer)
            _BearbJahr = value
        End Set
    End Property

    Friend WriteOnly Property CmbZhlg As Weltenor.Common.Gui.ccQuavitoCombo
        Set(ByVal value As Weltenor.Common.Gui.ccQuavitoCombo)
            _cmbZhlg = value
        End Set
    End Property

    Friend WriteOnly Property CmbArt As Weltenor.Common.Gui.ccQuavitoCombo
        Set(ByVal value As Weltenor.Common.Gui.ccQuavitoCombo)
            _cmbArt = value
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Empties only the TextBoxes that are direct children and leaves the combo selections
    ''' unchanged. Any exception is swallowed.
    ''' </summary>
    Friend Sub Clear()

        Try
            Dim cntrls As System.Collections.IEnumerator = Me.Controls.GetEnumerator

            Dim otherCntrl As Windows.Forms.Control
            While cntrls.MoveNext
                otherCntrl = CType(cntrls.Current, Windows.Forms.Control)

                If TypeOf otherCntrl Is TextBox Then
                    CType(otherCntrl, TextBox).Clear()
                End If
            End While

        Catch ex As Exception

        End Try


    End Sub

    Private Sub _cmbZhlg_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _cmbZhlg.SelectedIndexChanged
        Try
            ' Indexes 6 and 7 show txtBrf and its label, and any other index, including -1 for no
            ' selection, hides them. Setting SelectedIndex in QuavitoSetData also runs this
            ' handler.
            If _cmbZhlg.SelectedIndex = 6 Or _cmbZhlg.SelectedIndex = 7 Then
                lblBrf.Visible = True
                txtBrf.Visible = True
            Else
                lblBrf.Visible = False
                txtBrf.Visible = False
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the line from the current control values. If anything throws, such as a combo that
    ''' was never assigned, an empty string is returned instead.
    ''' </summary>
    Friend Function QuavitoGetData() As String

        Dim ret As String

        Try
            Dim dat As QuavitoSpecialBookData
            dat = New QuavitoSpecialBookData
            dat.BRFNr = txtBrf.Text
            dat.Kostenstelle = txtKst.Text
            dat.FahrtBeginn = txtStart.Text
            dat.FahrtZiel = txtZiel.Text
            dat.ZahlartID = _cmbZhlg.SelectedIndex
            dat.Zahlart = _cmbZhlg.Text
            dat.ArtIDx = _cmbArt.SelectedIndex

            ret = dat.ToDataLine(True)

            dat = Nothing

        Catch ex As Exception
            ret = String.Empty
        End Try

        Return ret

    End Function

    Friend Function QuavitoSetData(ByVal DataString As String) As Boolean

        Dim ret As Boolean
        Dim rdr As StringReader
        Dim strLine As String

        Try
            ret = False

            rdr = New StringReader(DataString)
            strLine = Nothing


            ' Lines are read until ReadLine returns Nothing at the end of the input. Empty lines
            ' are skipped, and so are lines without the "bkdtaspecial_v01:" prefix, which is
            ' compared case-insensitively.
            Do
                strLine = rdr.ReadLine()

                If Not String.IsNullOrEmpty(strLine) Then
                    If strLine.ToLower.StartsWith("bkdtaspecial_v01:") Then
                        Dim obj As QuavitoSpecialBookData
                        obj = New QuavitoSpecialBookData
                        ' A matching line that fails to parse ends the method at once with False.
                        If obj.FromDataLine(strLine) = True Then

                            txtBrf.Text = obj.BRFNr
                            txtKst.Text = obj.Kostenstelle
                            txtStart.Text = obj.FahrtBeginn
                            txtZiel.Text = obj.FahrtZiel
                            ' _cmbArt is set before _cmbZhlg. An out-of-range index throws, and
                            ' the catch then returns False even though the text boxes are already
                            ' filled.
                            _cmbArt.SelectedIndex = obj.ArtIDx
                            _cmbZhlg.SelectedIndex = obj.ZahlartID
                            ret = True
                        Else
                            Return False
                        End If
                        ' Clearing strLine ends the loop, so only the first matching line is
                        ' applied. For example, with the lines "x", "BKDTASPECIAL_V01:a" and
                        ' "bkdtaspecial_v01:b", only the second line is used.
                        strLine = Nothing
                        obj = Nothing

                    End If
                End If

            Loop Until strLine Is Nothing


        Catch ex As Exception
            ' A DataString of Nothing makes the StringReader constructor throw, so the method ends
            ' here and returns False.
            ret = False
        End Try

        Return ret

    End Function

#End Region

End Class
