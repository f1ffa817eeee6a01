' Shows the progress of a gateway operation in a small bordered form that centers itself over a
' parent control, a parent form or the primary screen. Progress events come from the object
' assigned through GtwAcc. Each event updates a message label, a first progress bar, and either a
' second progress bar or a data-speed gauge drawn in the same place. Each event also returns the
' cancel state to the sender through its ByRef argument. The gateway and parent should be set
' before the form is first activated.
Imports Weltenor.Common.Gui

Partial Public Class frmPrgrInfo
    Inherits Form

    ''' <summary>
    ''' Events are only handled once GtwAcc has assigned an instance, because the field is declared
    ''' WithEvents.
    ''' </summary>
    Private WithEvents _gtwAcc As QuavitoGateWayAccess
    Private _DrawIntern As Boolean = False
    Private _ShowDataSpeed As Boolean = False
    ''' <summary>
    ''' Set by the cancel button and never cleared, so every progress event after a cancel reports
    ''' an abort.
    ''' </summary>
    Private _Abort As Boolean = False
    ''' <summary>
    ''' Lets Activated center the form only once, even though activation recurs whenever focus
    ''' returns.
    ''' </summary>
    Private _FirstCall As Boolean = True
    Private _PrntForm As Form
    Private _PrntCtrl As Control

    Friend WriteOnly Property GtwAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            _gtwAcc = value
        End Set
    End Property

    ''' <summary>
    ''' Swaps the second bar for the speed gauge, which sits in the same spot. Errors from the gauge
    ''' are ignored so a progress update can still go on.
    ''' </summary>
    Friend WriteOnly Property QuavitoShwDtaSpd() As Boolean
        Set(ByVal value As Boolean)
            If value Then
                Prg2.Visible = False
                Try
                    quavitoDataSpeed.Visible = True
                    quavitoDataSpeed.Refresh()
                Catch ex As Exception

                End Try
            Else
                Prg2.Visible = True
                Try
                    quavitoDataSpeed.Visible = False
                Catch ex As Exception

                End Try
            End If
            _ShowDataSpeed = value
        End Set
    End Property

    Friend WriteOnly Property QuavitoParentForm() As Form
        Set(ByVal value As Form)
            _PrntForm = value
        End Set
    End Property

    Friend WriteOnly Property QuavitoParentControl() As Control
        Set(ByVal value As Control)
            _PrntCtrl = value
        End Set
    End Property

    Private Sub frmPrgrInfo_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        Dim pCtrl As Control
        Dim pSize As Drawing.Size
        Dim ParntLoc As Drawing.Point
        Dim eLoc As Drawing.Point
        If _FirstCall Then
            _FirstCall = False
            eLoc = New Drawing.Point
            ' A parent control wins over a parent form. With neither, the form centers on the
            ' primary screen's working area, and ParntLoc stays (0,0).
            pCtrl = _PrntCtrl
            If pCtrl Is Nothing Then
                pCtrl = _PrntForm
            End If
            If Not pCtrl Is Nothing Then
                ParntLoc = pCtrl.Location
                pSize = pCtrl.Size
                ' A control without a parent, such as a form, keeps its location.
                If pCtrl.Parent IsNot Nothing Then
                    ' A child control's Location is relative to its parent, so it is converted to
                    ' screen coordinates before centering.
                    ParntLoc = pCtrl.Parent.PointToScreen(pCtrl.Location)
                End If
            Else
                pSize.Width = Screen.PrimaryScreen.WorkingArea.Width
                pSize.Height = Screen.PrimaryScreen.WorkingArea.Height
            End If
            ' Example: a parent at X=100 and 600 wide, with this form 400 wide, gives
            ' 100+(600-400)\2 = 200. Only X is kept at least 10; Y may go negative when the form
            ' is taller than the parent.
            eLoc.X = ParntLoc.X + (pSize.Width - Me.Width) \ 2
            If eLoc.X < 10 Then eLoc.X = 10
            eLoc.Y = ParntLoc.Y + (pSize.Height - Me.Height) \ 2
            Me.Location = eLoc
            Me.BringToFront()
            ' Pumps pending messages so the form appears and paints at once.
            Application.DoEvents()
            Me.Refresh()
            Application.DoEvents()
        End If
    End Sub

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Prg1.ForeColor = quavitoGuiColors.QuavitoBlue
        Me.Prg2.ForeColor = quavitoGuiColors.QuavitoGreen
        Me.Prg1.Visible = False
        Me.Prg2.Visible = False
        ' Both bars start hidden until a progress event asks for them.
        Me.quavitoDataSpeed.Location = Me.Prg2.Location
        Me.quavitoDataSpeed.Width = Me.Prg2.Width
        With quavitoDataSpeed
            ' The gauge takes values from 10 to 160, with band limits set in between.
            .MaximumValue = 160
            .MinimunValue = 10
            .EndSolidStart = 100
            .EndMiddle = 50
            .StartMiddle = 30
            .StartSolidEnd = 20
        End With
    End Sub

    Private Sub me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Me.BackColor = quavitoGuiColors.CtrlWindowBackground
            Dim Rct As Rectangle = Me.ClientRectangle
            ' Insets the rectangle by one pixel so the 2-pixel border stays inside the client
            ' area.
            Rct.X += 1
            Rct.Y += 1
            Rct.Height -= 2
            Rct.Width -= 2
            Using BorderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, Rct)
            End Using
        Catch ex As Exception
        Finally
            _DrawIntern = False
        End Try
    End Sub

    Private Sub btnCancel_QuavitoCtrlEvent(ByVal Sender As System.Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnCancel.QuavitoCtrlEvent
        _Abort = True
    End Sub

    ''' <summary>
    ''' e is ByRef so that the Abort flag written below reaches the sender.
    ''' </summary>
    Private Sub _gtwAcc_QuavitoDataProgress(ByVal Sender As Object, ByRef e As IxnoRio.QuavitoDataProgressEventArgs) Handles _gtwAcc.QuavitoDataProgress
        Try
            Me.QuavitoShwDtaSpd = e.ShowDataSpeed
            With e.Progress
                Me.lblMsg.Text = .CrntAction
                Me.lblMsg.Refresh()
                If .Prg1Use Then
                    Prg1.MinimunValue = .Prg1Min
                    Prg1.MaximumValue = .Prg1Max
                    Prg1.CurrentValue = .Prg1Crt
                    ' The bar text is replaced by DataText only in data-speed mode.
                    If e.ShowDataSpeed Then
                        Prg1.Text = e.DataText
                    End If
                    If Not Prg1.Visible Then Prg1.Visible = True
                    Prg1.Refresh()
                Else
                    Prg1.Visible = False
                End If
                ' In data-speed mode, Prg2Crt drives the gauge, and Prg2Min and Prg2Max are
                ' ignored.
                If Not e.ShowDataSpeed Then
                    If .Prg2Use Then
                        Prg2.MinimunValue = .Prg2Min
                        Prg2.MaximumValue = .Prg2Max
                        Prg2.CurrentValue = .Prg2Crt
                        If Not Prg2.Visible Then Prg2.Visible = True
                        Prg2.Refresh()
                        ' Processing messages here lets the form repaint and a cancel click be
                        ' handled during a long run.
                        Application.DoEvents()
                        Me.Refresh()
                    Else
                        Prg2.Visible = False
                    End If
                Else
                    Try
                        Me.quavitoDataSpeed.CurrentValue = .Prg2Crt
                    Catch ex As Exception

                    End Try
                End If
                e.Abort = _Abort
            End With
        Catch ex As Exception

        End Try
    End Sub

    Private Sub frmPrgrInfo_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ' Keeps the gauge over the second bar after any resize.
        Me.quavitoDataSpeed.Location = Me.Prg2.Location
        Me.quavitoDataSpeed.Width = Me.Prg2.Width
    End Sub

    Private Sub frmPrgrInfo_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' A top-level form has no Parent, so this throws, and the label falls back to "F "
            ' plus the ParentForm name. Any failure there too is ignored.
            Label1.Text = "C " & Me.Parent.Name
        Catch ex As Exception
            Try
                Label1.Text = "F " & Me.ParentForm.Name
            Catch ex1 As Exception

            End Try
        End Try
    End Sub

End Class
