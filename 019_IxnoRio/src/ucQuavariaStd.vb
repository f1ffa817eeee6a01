' Hosts three child views stacked at one spot and lets a stepper choose which is shown.
' QuavitoInitControl must run first: it keeps the gateway access, builds the children sized to the
' stepper's width and the remaining client height, shows only the first, and sets the stepper to
' function 1. On each function change the handler hides all children except movers, steppers and
' labels, then shows and focuses the one for the new ID.
Partial Public Class ucQuavariaStd
    Private _GtwAcc As QuavitoGateWayAccess

    ' Operational Variables
    Private WithEvents _uxQuavariaGrp As ucQuavariaStdChldGrp
    Private WithEvents _uxQuavariaKto As ucQuavariaStdChldKto
    Private WithEvents _uxQuavariaBtxt As ucQuavariaStdChlBtxt
    Private _BaseLocation As Point

    Public Sub New()
        InitializeComponent()
        AddHandler Me.Load, AddressOf ucQuavariaStd_Load
    End Sub

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWay.QuavitoGateWayAccess) As Boolean

        Try
            ' The result starts as True and only the Catch sets it to False, so a failure during
            ' setup reaches the caller as a return value rather than an exception.
            QuavitoInitControl = True

            ' continue initialization
            _GtwAcc = GtwAcc

            _uxQuavariaGrp = New ucQuavariaStdChldGrp
            With _uxQuavariaGrp
                .Location = _BaseLocation
                .Width = Me.quavitoStpp.Width
                ' Location is set first, so .Top already holds the base Y. The height fills the
                ' client area below it: a top of 40 in a 300-pixel-high control gives 260.
                .Height = Me.ClientSize.Height - .Top
                Me.Controls.Add(_uxQuavariaGrp)
                .Visible = True
            End With

            _uxQuavariaKto = New ucQuavariaStdChldKto
            With _uxQuavariaKto
                .Location = _BaseLocation
                .Width = Me.quavitoStpp.Width
                .Height = Me.ClientSize.Height - .Top
                Me.Controls.Add(_uxQuavariaKto)
                .Visible = False
            End With

            _uxQuavariaBtxt = New ucQuavariaStdChlBtxt
            With _uxQuavariaBtxt
                .Location = _BaseLocation
                .Width = Me.quavitoStpp.Width
                .Height = Me.ClientSize.Height - .Top
                Me.Controls.Add(_uxQuavariaBtxt)
                .Visible = False
            End With

            ' set stepper to default value
            Me.quavitoStpp.TmxSetToFunctionID(1)

        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

    Private Sub UcQuavitoStepper1_QuavitoFunctionChanged(ByVal Sender As Object, ByVal E As Weltenor.Common.Gui.TmxStepperFunctionEventArgs) Handles quavitoStpp.TmxFunctionChanged

        Try
            ' Verberge alle Formulare
            For Each CurrentControl As Control In Controls
                ' Select Case True takes the first Case whose type test holds. The navigation
                ' frame stays visible, while every other control, including all three child views,
                ' is hidden.
                Select Case True
                    Case TypeOf CurrentControl Is Weltenor.Common.Gui.ucTmxMover
                        ' dont handle
                    Case TypeOf CurrentControl Is Weltenor.Common.Gui.ucTmxStepper
                        ' dont handle
                    Case TypeOf CurrentControl Is Label
                        ' dont handle
                    Case Else
                        CurrentControl.Visible = False
                End Select
            Next

        Catch ex As Exception
            ' errors are ignored for robustness
        End Try

        ' selektiere neues Formular
        ' activate desired form
        Select Case E.FunctionID
            ' The cases match the QuavitoFunctionID values of the step buttons: 1 groups, 2
            ' accounts, 3 posting texts. Any other ID leaves every view hidden.
            Case 1
                ' Visible is set before Focus, since a hidden control cannot take focus.
                With _uxQuavariaGrp
                    .Visible = True
                    .Focus()
                End With
            Case 2
                With _uxQuavariaKto
                    .Visible = True
                    .Focus()
                End With
            Case 3
                With _uxQuavariaBtxt
                    .Visible = True
                    .Focus()
                End With
        End Select

    End Sub

End Class
