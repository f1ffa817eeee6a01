' Hosts a three-step settings wizard (network, program, accept) whose child panels share one spot
' below the step bar, with only the panel for the selected step visible. Assigning a settings
' object through TmxNwSetts fills the panels with its values. The move buttons shift the step by
' one, clamped to 1–3, and each new selection swaps the visible panel. An accept request from any
' child panel copies the panel values back into that same object, writes it with WriteData and
' raises a close-window request.
Imports Weltenor.Common
Imports Weltenor.Common.Gui

''' <summary>
''' UserControl that allows settings
''' </summary>
Public Class ucProgSets
    Implements ITmxGuiBaseMemberOld

    ''' <summary>
    ''' The three child panels are created with the control and added to its Controls in the
    ''' constructor.
    ''' </summary>
    Private WithEvents _ucNwSets As New ucChldNwSetts
    Private WithEvents _ucPrgSets As New ucChldPrgSetts
    Private WithEvents _ucOvrVw As New ucChldSettsOverView

    ''' <summary>
    ''' Raised here only with REQUEST_CLOSE_WINDOW, after an accept request has been handled.
    ''' </summary>
    Public Event TmxCtrlEvent As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld _
                    Implements Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent
    ''' <summary>
    ''' Initialises the userControl
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        MyBase.BackColor = tmxGuiColors.CtrlWindowBackground

        ' The IDs 1, 2 and 3 are the values the selection handler switches on and the move handler
        ' clamps to.
        With tmxStep
            .ItemWidth = 150
            .AddItem("Netzwerk", 1)
            .AddItem("Programm", 2)
            .AddItem("Übernehmen", 3)
        End With

        With _ucNwSets
            .Name = "NwSets"
            ' All three panels get this same point, 10 pixels below the step bar, so they overlap
            ' and only their Visible flag decides which one shows.
            .Location = New Drawing.Point(tmxStep.Left, tmxStep.Bottom + 10)
            .Visible = False
            .BackColor = Me.BackColor
        End With
        Me.Controls.Add(_ucNwSets)

        With _ucPrgSets
            .Name = "PrgSets"
            .Location = New Drawing.Point(tmxStep.Left, tmxStep.Bottom + 10)
            .Visible = False
            .BackColor = Me.BackColor
        End With
        Me.Controls.Add(_ucPrgSets)

        With _ucOvrVw
            .Name = "OverVw"
            .Location = New Drawing.Point(tmxStep.Left, tmxStep.Bottom + 10)
            .Visible = False
            ' The overview panel is handed the other two panels themselves.
            .QuavitoNwSets = _ucNwSets

            .QuavitoPrgSets = _ucPrgSets
            .BackColor = Me.BackColor
        End With
        Me.Controls.Add(_ucOvrVw)

    End Sub


    ''' <summary>
    ''' Holds a reference of the network configuration
    ''' </summary>
    Private _NwSetts As NwSettings

    ''' <summary>
    ''' The setter drops the value, so the colour stays what the constructor set through
    ''' MyBase.BackColor.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
        End Set
    End Property

    ''' <summary>
    ''' Setting the property fills the child panels from the object; Nothing only hides the push
    ''' button and leaves the panels as they were.
    ''' </summary>
    Friend Property TmxNwSetts() As NwSettings
        Get
            Return Me._NwSetts
        End Get
        Set(ByVal value As NwSettings)

            'store the _setts instance
            Me._NwSetts = value

            If Me._NwSetts Is Nothing Then
                'no settings -> hide settings sheet
                Me.tmxMove.TmxIsVisible(Gui.TmxBtnTypeModes.BTN_PUSH) = False
            Else

                Me.tmxMove.TmxIsVisible(Gui.TmxBtnTypeModes.BTN_PUSH) = True

                With Me._NwSetts
                    Me._ucNwSets.txtAdr.Text = .InitialSvr.Address
                    Me._ucNwSets.txtPort.Text = .InitialSvr.Port.ToString
                    Me._ucNwSets.txtClt.Text = .CltId

                    Me._ucPrgSets.chkAutoUpd.Checked = .prmAutoUpdate
                    Me._ucPrgSets.chkTipOfDay.Checked = .prmShowTips
                    Me._ucPrgSets.QuavitoBaseDir = .BaseOutDir
                    ' A mask of 0 selects the old option and any other value the new one; on
                    ' accept only 0 or 1 is stored, so a mask of 5 is saved back as 1.
                    If .prmAccountMask = 0 Then
                        Me._ucPrgSets.optAbrAlt.Checked = True
                        Me._ucPrgSets.optAbrNew.Checked = False
                    Else
                        Me._ucPrgSets.optAbrAlt.Checked = False
                        Me._ucPrgSets.optAbrNew.Checked = True

                    End If


                    Me._ucPrgSets.chkUseLog.Checked = .prmUseLogFile
                End With
            End If
        End Set
    End Property

    Private Sub ucProgSets_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Selecting step 1 raises the step bar's selection event, whose handler shows the network
        ' panel.
        Me.tmxStep.QuavitoSelectFunction(1)
    End Sub

    Private Sub ucProgSets_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        Try
            ' Insetting by 1 on each side and 2 in size keeps the 2-pixel pen inside the control;
            ' a 200x100 client area gives a rectangle at (1,1) of 198x98.
            Dim rec As Rectangle = Me.ClientRectangle
            rec.X += 1
            rec.Y += 1
            rec.Height -= 2
            rec.Width -= 2

            Using borderPen As New Pen(tmxGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, rec)
            End Using
        Catch ex As Exception

        End Try
    End Sub


    Private Sub tmxStep_TmxNewSelection(ByVal Sender As Object, _
                                        ByVal e As Gui.QuavitoMainSelectEventArgs) _
                                        Handles tmxStep.QuavitoNewSelection

        ' Every panel is hidden first, so an ID outside 1–3 leaves none showing.
        Me._ucNwSets.Visible = False
        Me._ucOvrVw.Visible = False
        Me._ucPrgSets.Visible = False
        Select Case e.SelID
            Case 1 'netwoerk
                ' Prev is off on the first step and Next on the last, so the move buttons can't
                ' leave the range.
                Me.tmxMove.TmxNextEnabled = True
                Me.tmxMove.TmxPrevEnabled = False

                Me._ucNwSets.Visible = True
                Me._ucNwSets.Focus()

            Case 2 'programmeinstellungen
                Me.tmxMove.TmxNextEnabled = True
                Me.tmxMove.TmxPrevEnabled = True

                Me._ucPrgSets.Visible = True
                Me._ucPrgSets.Focus()
            Case 3
                Me.tmxMove.TmxNextEnabled = False
                Me.tmxMove.TmxPrevEnabled = True

                Me._ucOvrVw.Visible = True
                ' ShowSettings runs on each entry to step 3.
                Me._ucOvrVw.ShowSettings()
                Me._ucOvrVw.Focus()
        End Select
        Me.Refresh()

    End Sub


    Private Sub tmxMove_TmxCtrlEvent(ByVal Sender As System.Object, _
                                     ByVal e As Gui.QuavitoGuiCommonEventArgsOld) Handles tmxMove.TmxCtrlEvent

        ' Starts from the current step; event types other than next or previous leave it
        ' unchanged, and it is still reselected below.
        Dim newPos As Integer = Me.tmxStep.QuavitoCurrentFunctionID

        Select Case e.CommonGuiEventType
            Case TmxGuiCommonEventTypesOld.REQUEST_MOVE_NEXT
                newPos += 1
            Case TmxGuiCommonEventTypesOld.REQUEST_MOVE_PREV
                newPos -= 1
        End Select

        ' Clamps to the valid steps, so Next on step 3 gives 4 and falls back to 3.
        Select Case newPos
            Case Is <= 1
                newPos = 1
            Case Is >= 3
                newPos = 3
        End Select

        Me.tmxStep.QuavitoSelectFunction(newPos)

    End Sub

    ''' <summary>
    ''' One handler serves all three child panels; only REQUEST_ACCEPT_PARAMS is acted on.
    ''' </summary>
    Private Sub _ucOvrVw_TmxCtrlEvent(ByVal Sender As System.Object, _
                                     ByVal e As Gui.QuavitoGuiCommonEventArgsOld) _
                                    Handles _ucOvrVw.QuavitoCtrlEvent, _ucNwSets.QuavitoCtrlEvent, _ucPrgSets.QuavitoCtrlEvent
        Select Case e.CommonGuiEventType
            Case TmxGuiCommonEventTypesOld.REQUEST_ACCEPT_PARAMS
                ' Writes into the object last assigned through TmxNwSetts, so whoever assigned it
                ' sees the changed values.
                With Me._NwSetts
                    .InitialSvr.Address = Me._ucNwSets.txtAdr.Text
                    ' The port box's own reading: empty or non-numeric text gives 0, as the box
                    ' itself turns it into 0 when it is left.
                    .InitialSvr.Port = Me._ucNwSets.txtPort.Value
                    .CltId = Me._ucNwSets.txtClt.Text

                    Me._NwSetts.prmAutoUpdate = Me._ucPrgSets.chkAutoUpd.Checked
                    Me._NwSetts.prmShowTips = Me._ucPrgSets.chkTipOfDay.Checked

                    Me._NwSetts.BaseOutDir = Me._ucPrgSets.QuavitoBaseDir

                    If Me._ucPrgSets.optAbrNew.Checked Then
                        Me._NwSetts.prmAccountMask = 1 'new params
                    Else
                        Me._NwSetts.prmAccountMask = 0 'old layout
                    End If

                    Me._NwSetts.prmUseLogFile = Me._ucPrgSets.chkUseLog.Checked

                    ' A failed write only shows a message box.
                    If Not Me._NwSetts.WriteData Then
                        MsgBox("Fehler beim Schreiben der Programmeinstellungen", MsgBoxStyle.Exclamation, _
                               "Verarbeitungsfehler")

                    End If
                End With


                ' The close request is raised whether or not WriteData succeeded.
                RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.REQUEST_CLOSE_WINDOW))

        End Select
    End Sub

End Class
