' Hosts a step navigator (quavitoStep) for a staged settlement workflow and pins the control's
' background colour. QuavitoInitControl fills the navigator, keeps only the first entry enabled
' and selects it. CtrlHandling moves the navigator for next/previous events and re-raises two
' other event types through QuavitoCtrlEvent.
Imports Weltenor.Common.Gui

Public Class ucFhrAbrEx
    Implements IQuavitoGuiBaseMemberOld
    Private _GtwAcc As QuavitoGateWayAccess

    ''--Basislocaction
    Private _BaseLocation As Point
    Private _DelCtrlHdlr As New TmxGuiCommonEventHandlerOld(AddressOf CtrlHandling)
    ''' <summary>
    ''' True only while QuavitoInitControl runs, so the BackColorChanged handler skips its reset
    ''' during setup.
    ''' </summary>
    Private _IsInternal As Boolean = False

    Public Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent

    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            _GtwAcc = value
        End Set
    End Property

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            ' Preset to True; only the Catch path returns False.
            QuavitoInitControl = True
            _IsInternal = True
            Me.BackColor = quavitoGuiColors.CtrlWindowBackground
            With quavitoStep
                .ItemWidth = 150
                .AddItem("Fahrer", 1)
                .AddItem("Schichten", 2)
                .AddItem("Zu- / Abbuchungen", 3)
                ' The last three entries are added without a function ID.
                .AddItem("Tanken, sonstiges")
                .AddItem("Lohn / Abschlag")
                .AddItem("Zusammenfassung")
                .Text = "Kein Personal zur Abrechnung gewählt"
            End With
            _GtwAcc = GtwAcc
            ' Disables the IDs in the semicolon-separated list, then selects ID 1 as the starting
            ' step.
            quavitoStep.QuavitoDisable("2;3;4;5;6;7;8")
            quavitoStep.QuavitoSetToFunctionID(1)
        Catch ex As Exception
            QuavitoInitControl = False
        Finally
            ' Cleared even after an exception, so later outside colour changes are reverted again.
            _IsInternal = False
        End Try

    End Function

    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)
        Select Case e.CommonGuiEventType
            ' These types are deliberately ignored, and unlisted types also do nothing.
            Case QuavitoGuiCommonEventTypesOld.Nothing, QuavitoGuiCommonEventTypesOld.LostFocuse
            Case QuavitoGuiCommonEventTypesOld.QuavitoGuiNext
                quavitoStep.QuavitoNext()
            Case QuavitoGuiCommonEventTypesOld.QuavitoGuiPrevios
                quavitoStep.QuavitoPrevios()
            ' Not handled here; passed unchanged to this control's subscribers.
            Case QuavitoGuiCommonEventTypesOld.QuavitoGuiProztressBWD, QuavitoGuiCommonEventTypesOld.QuavitoItemSelectionClick
                RaiseEvent QuavitoCtrlEvent(Me, e)
        End Select
    End Sub

    Private Sub ucFhrAbr_BackColorChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.BackColorChanged
        ' An outside BackColor change is undone by restoring the standard window background.
        If Not _IsInternal Then
            Me.BackColor = quavitoGuiColors.CtrlWindowBackground
        End If
    End Sub

End Class
