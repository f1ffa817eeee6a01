' Keeps a two-column list view laid out with a fixed 100-pixel first column and a second column
' filling the remaining client width, and enables option controls only while their governing check
' box is checked. A shared flag stops the layout code from reacting to the width changes it makes
' itself.
Imports Weltenor.Common.Gui
Imports Quavaria.Common
Imports Quavaria.Common.Gui

Public Class ucQuavariaStdChldKto
    ''' <summary>
    ''' Boolean variable to avoid recursion
    ''' </summary>
    Private _isInternal As Boolean = False

#Region "Properties and Event Handlers"

    Private Sub ListView1_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnWidthChangedEventArgs) Handles ListView1.ColumnWidthChanged
        ' Setting widths below raises ColumnWidthChanged again, and the flag makes those nested
        ' calls do nothing.
        If Not _isInternal Then
            Try
                _isInternal = True

                clmKtoNr.Width = 100
                ' For example, a client width of 400 gives widths of 100 and 300.
                clmKtoBez.Width = ListView1.ClientSize.Width - clmKtoNr.Width


            Finally
                _isInternal = False
            End Try
        End If
    End Sub

    Private Sub ListView1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.Resize
        Try
            _isInternal = True

            clmKtoNr.Width = 100
            clmKtoBez.Width = ListView1.ClientSize.Width - clmKtoNr.Width
        Finally
            ' Resetting in Finally keeps later column events from being ignored if the resize
            ' throws.
            _isInternal = False
        End Try
    End Sub

#End Region

    Private Sub chkGrpMwst_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkGrpMwst.CheckedChanged
        ' The ten chkMwst boxes follow the group box, and their own Checked values stay as they
        ' were.
        chkMwst1.Enabled = chkGrpMwst.Checked
        chkMwst2.Enabled = chkGrpMwst.Checked
        chkMwst3.Enabled = chkGrpMwst.Checked
        chkMwst4.Enabled = chkGrpMwst.Checked
        chkMwst5.Enabled = chkGrpMwst.Checked
        chkMwst6.Enabled = chkGrpMwst.Checked
        chkMwst7.Enabled = chkGrpMwst.Checked
        chkMwst8.Enabled = chkGrpMwst.Checked
        chkMwst9.Enabled = chkGrpMwst.Checked
        chkMwst10.Enabled = chkGrpMwst.Checked
    End Sub

    Private Sub chkBArt_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkBArt.CheckedChanged
        optBArt1.Enabled = chkBArt.Checked
        optBArt2.Enabled = chkBArt.Checked
    End Sub

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
