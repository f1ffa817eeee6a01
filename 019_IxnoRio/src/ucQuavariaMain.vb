' A user control that hosts six child panels behind a tab strip and shows one panel at a time. On
' load it registers six tab entries with IDs 1 to 6, then adds all six panels at the same point
' just below the tab strip, so they overlap. Choosing a tab hides the other five panels, shows the
' one for that ID, passes it the stored gateway access object through its QuavitoInitControl,
' gives it focus and repaints. QuavitoInitControl on this control must run first, because it
' stores the gateway object that every later tab choice hands on. The Paint handler draws a
' two-pixel border inside the client area.
Partial Public Class ucQuavariaMain
    ''' <summary>
    ''' Stays Nothing until QuavitoInitControl assigns it. Each tab choice passes its current value
    ''' to the panel being shown.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region " Internal Declarations "

    Private WithEvents QuavariaMan As New ucQuavariaManKmpl
    Private WithEvents QuavariaXchg As New ucQuavariaExchge

    Private WithEvents QuavariaAbschl As New ucQuavariaAbschl

    Private WithEvents QuavariaBtxt As New ucQuavariaBtxt

    Private WithEvents QuavariaKto As New ucQuavariaKonten

    Private WithEvents QuavariaPrnt As New ucQuavariaPrint

#End Region

#Region " Public Interface "

    ''' <summary>
    ''' Returns True unless one of the steps throws, in which case it returns False. _GtwAcc is
    ''' assigned before the calls that can fail, so it may already hold the new object even when the
    ''' result is False.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            QuavariaMan.QuavitoInitControl(_GtwAcc)
            ' ID 1 is the "Buchen" entry added in Load, which belongs to the QuavariaMan panel set
            ' up on the line above.
            quavitoTab.QuavitoSetToFunctionID(1)
            Me.Refresh()
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function


#End Region

#Region " Event Processing "

    Private Sub ucQuavariaMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        With quavitoTab
            .ItemWidth = 150
            ' These IDs must match the Case values in quavitoTab_QuavitoNewSelection.
            .AddItem("Buchen", 1)
            .AddItem("Datenübernahme", 2)

            .AddItem("Abschlüsse", 3)
            .AddItem("Ausdrucke", 4)
            .AddItem("Buchungstexte", 5)
            .AddItem("Konten", 6)

            .Text = "Kassenbuch"
        End With
        With QuavariaMan
            .Name = "QuavariaMan"
            ' The panel's top edge sits 5 pixels below the tab strip. For example, if the strip
            ' has Top 0 and Height 30, the panel's Y is 35. With a client height of 400, the next
            ' line then gives a panel height of 400 − 35 − 20 = 345.
            .Location = New Point(3, quavitoTab.Top + quavitoTab.Height + 5)
            .Height = Me.ClientRectangle.Height - .Top - 20
            ' Only this panel gets a width taken from the client area (10 pixels less than it).
            ' The other panels keep their own width.
            .Width = Me.ClientRectangle.Width - 10
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        End With
        Me.Controls.Add(QuavariaMan)
        With QuavariaXchg
            .Name = "QuavariaXchg"
            .Location = New Point(3, quavitoTab.Top + quavitoTab.Height + 5)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
        End With
        Me.Controls.Add(QuavariaXchg)
        With QuavariaAbschl
            .Name = "QuavariaAbschl"
            .Location = New Point(3, quavitoTab.Top + quavitoTab.Height + 5)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
        End With
        Me.Controls.Add(QuavariaAbschl)

        With QuavariaPrnt
            .Name = "QuavariaPrnt"
            .Location = New Point(3, quavitoTab.Top + quavitoTab.Height + 5)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
        End With
        Me.Controls.Add(QuavariaPrnt)
        With QuavariaBtxt
            .Name = "QuavariaBtxt"
            .Location = New Point(3, quavitoTab.Top + quavitoTab.Height + 5)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        End With
        Me.Controls.Add(QuavariaBtxt)
        With QuavariaKto
            .Name = "QuavariaKto"
            .Location = New Point(3, quavitoTab.Top + quavitoTab.Height + 5)
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left
        End With
        Me.Controls.Add(QuavariaKto)

    End Sub

    Private Sub ucQuavariaMain_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Any exception raised while drawing is caught and ignored, so a paint failure never
        ' leaves this handler.
        Try
            ' Rectangle is a structure, so RC is a copy and the changes below leave
            ' ClientRectangle as it was. They shrink the copy by 1 pixel on each side: a client
            ' width of 200 becomes X 1 with Width 198.
            Dim RC As Rectangle = Me.ClientRectangle
            RC.X += 1
            RC.Y += 1
            RC.Height -= 2
            RC.Width -= 2

            ' The Using block disposes the pen after each paint, so a new pen is created on every
            ' repaint.
            Using BorderPen As New Pen(Weltenor.Common.Gui.quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, RC)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Private Sub quavitoTab_QuavitoNewSelection(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoMainSelectEventArgs) Handles quavitoTab.QuavitoNewSelection
        ' SelID values come from the AddItem calls in Load. An ID that matches no Case leaves
        ' every panel's visibility unchanged.
        Select Case e.SelID
            Case 1
                ' Every case hides the other five panels before showing its own. Since all six
                ' panels overlap at the same location, this ensures only the chosen one shows.
                QuavariaXchg.Visible = False
                QuavariaAbschl.Visible = False
                QuavariaPrnt.Visible = False
                QuavariaBtxt.Visible = False
                QuavariaKto.Visible = False
                QuavariaMan.Visible = True
                ' The panel is re-initialised with _GtwAcc every time its tab is chosen, not just
                ' the first time.
                QuavariaMan.QuavitoInitControl(_GtwAcc)
                QuavariaMan.Focus()
                Me.Refresh()
            Case 2 ' Datenübernahme
                QuavariaMan.Visible = False
                QuavariaAbschl.Visible = False
                QuavariaPrnt.Visible = False
                QuavariaBtxt.Visible = False
                QuavariaKto.Visible = False
                QuavariaXchg.Visible = True
                QuavariaXchg.QuavitoInitControl(_GtwAcc)
                QuavariaXchg.Focus()
                Me.Refresh()
            Case 3
                QuavariaMan.Visible = False
                QuavariaPrnt.Visible = False
                QuavariaXchg.Visible = False
                QuavariaBtxt.Visible = False
                QuavariaKto.Visible = False
                QuavariaAbschl.Visible = True
                QuavariaAbschl.QuavitoInitControl(_GtwAcc)
                QuavariaAbschl.Focus()
                Me.Refresh()
            Case 4
                QuavariaMan.Visible = False
                QuavariaAbschl.Visible = False
                QuavariaXchg.Visible = False
                QuavariaBtxt.Visible = False
                QuavariaKto.Visible = False
                QuavariaPrnt.Visible = True
                QuavariaPrnt.QuavitoInitControl(_GtwAcc)
                QuavariaPrnt.Focus()
                Me.Refresh()
            Case 5
                QuavariaMan.Visible = False
                QuavariaXchg.Visible = False
                QuavariaAbschl.Visible = False
                QuavariaPrnt.Visible = False
                QuavariaKto.Visible = False
                QuavariaBtxt.Visible = True
                QuavariaBtxt.QuavitoInitControl(_GtwAcc)
                QuavariaBtxt.Focus()
                Me.Refresh()
            Case 6
                QuavariaMan.Visible = False
                QuavariaXchg.Visible = False
                QuavariaAbschl.Visible = False
                QuavariaPrnt.Visible = False
                QuavariaBtxt.Visible = False
                QuavariaKto.Visible = True
                QuavariaKto.QuavitoInitControl(_GtwAcc)
                QuavariaKto.Focus()
                Me.Refresh()
        End Select
    End Sub

#End Region

End Class
