' Hosts a two-entry tab strip above a set of stacked panels that all sit at the same position, and
' shows one panel at a time. Load adds tab items 1 ("Erstellen") and 2 ("Ausgeben") and places
' four panels at (3,73), with only BrtLhnEditNeu visible. QuavitoInitControl stores the gateway
' access object, selects item 1 and initialises the visible panel. The selection handler later
' passes the stored gateway to whichever panel it shows, so QuavitoInitControl must run before the
' user switches tabs.
Option Strict Off

Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Public Class ucBrtLhn
    ''' <summary>
    ''' Set only by QuavitoInitControl and passed to each panel the tab selection shows; it is
    ''' Nothing until then.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region "Initialisation"

    Public Sub New()

        '----------------------------
        ' Dieser Aufruf ist fuer den Windows Form-Designer erforderlich.
        '------------------------------------------------------------------
        InitializeComponent()

    End Sub

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try

            QuavitoInitControl = True

            _GtwAcc = GtwAcc

            ' Selects item 1 so the strip matches the panel that Load left visible.
            QuavitoTab.QuavitoSelectFunction(1)

            BrtLhnEditNeu.QuavitoInitControl(GtwAcc)
            Me.Refresh()

        Catch ex As Exception
            ' Any exception during setup only yields False; _GtwAcc may already be stored by then.
            QuavitoInitControl = False

        End Try
    End Function

#End Region

    Private Sub ucBrtLhn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With QuavitoTab
            .ItemWidth = 150
            .AddItem("Erstellen", 1)
            .AddItem("Ausgeben", 2)
            .Text = ""
        End With


        With BrtLhnEditNeu
            .Visible = True
            .Location = New Point(3, 73)
            .Name = "BrtLhnEditNeu"
        End With
        Me.Controls.Add(BrtLhnEditNeu)

        With BrtLhnAusgEdt
            .Visible = False
            .Location = New Point(3, 73)
            .Name = "BrtLhnAusgEdt"
        End With
        Me.Controls.Add(BrtLhnAusgEdt)

        With BrtLhnErstlg
            .Visible = False
            .Location = New Point(3, 73)
            .Name = "BrtLhnErstlg"
        End With
        Me.Controls.Add(BrtLhnErstlg)
        With BrtLhnPrint
            .Visible = False
            .Location = New Point(3, 73)
            .Name = "BrtLhnPrint"
        End With
        Me.Controls.Add(BrtLhnPrint)

    End Sub

    Private Sub ucBrtLhn_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Dim pCliR As Rectangle = Me.ClientRectangle

            ' The rectangle is inset because a 2-pixel pen is drawn centred on its edge. For a 200
            ' x 100 client area it becomes (1,1,198,98), which keeps the whole stroke inside the
            ' control.
            pCliR.X += 1
            pCliR.Y += 1
            pCliR.Height -= 2
            pCliR.Width -= 2

            Using borderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, pCliR)
            End Using

        Catch ex As Exception

        End Try
    End Sub

    Private Sub QuavitoTab_QuavitoNewSelection(ByVal Sender As Object, ByVal e As QuavitoMainSelectEventArgs) Handles QuavitoTab.QuavitoNewSelection

        ' Each switch hides the other panel and re-runs the shown panel's initialisation, so its
        ' data is reloaded on every switch; any other SelID changes nothing.
        Select Case e.SelID
            Case 1
                BrtLhnAusgEdt.Visible = False

                With BrtLhnEditNeu
                    .Visible = True
                    .Refresh()
                    .QuavitoInitControl(_GtwAcc)
                End With

            Case 2
                BrtLhnEditNeu.Visible = False
                '-----------------------------
                With BrtLhnAusgEdt
                    .Visible = True
                    .Refresh()
                    .QuavitoInitControl(_GtwAcc)
                End With
        End Select
    End Sub

End Class
