' Hosts the ucShtInfos control for a set of active shifts: the caller sets the gateway access and
' shift collection, which Load passes on, and may set a calling control that is repainted whenever
' the form moves.
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc
Friend Class frmShiftInfo_01
    Private _GtwAcc As QuavitoGateWayAccess
    Dim _ShiftCol As DataTransportClasses.ShiftTripMovement.TmxShiftCol
    Dim _CallControl As Control

    Friend WriteOnly Property CallControl() As Control
        Set(ByVal value As Control)
            _CallControl = value
        End Set
    End Property
    Friend WriteOnly Property QuavitoShiftsActive() As DataTransportClasses.ShiftTripMovement.TmxShiftCol
        Set(ByVal value As DataTransportClasses.ShiftTripMovement.TmxShiftCol)
            _ShiftCol = value
        End Set
    End Property
    Friend WriteOnly Property QuavitoGateWayAcc() As QuavitoGateWayAccess
        Set(ByVal value As QuavitoGateWayAccess)
            _GtwAcc = value
        End Set
    End Property


    ''' <summary>
    ''' Both properties must be set before the form loads, since they are only read here.
    ''' </summary>
    Private Sub frmShiftInfo_01_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.BackColor = quavitoGuiColors.CtrlWindowBackground

        ucShtInfos.QuavitoInitControl(_GtwAcc, _ShiftCol)

    End Sub

    ''' <summary>
    ''' Each move makes the calling control repaint; nothing happens when none was set.
    ''' </summary>
    Private Sub frmShiftInfo_01_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        If Not _CallControl Is Nothing Then
            _CallControl.Invalidate()
        End If
    End Sub
End Class
