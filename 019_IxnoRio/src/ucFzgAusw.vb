''' <summary>
''' Holds a gateway access object, puts uxFzgLst into checkbox mode, initialises it with that
''' object, and re-raises only Fahrzeug selection events to its own listeners.
''' </summary>
Public Class ucFzgAusw

    Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld
    Private _GtwAcc As QuavitoGateWayAccess


    Private _DelCtrlHdlr As Weltenor.Common.Gui.TmxGuiCommonEventHandlerOld = AddressOf CtrlHandling

#Region "Events"
    Public Event QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld) Implements Weltenor.Common.Gui.ITmxGuiBaseMemberOld.TmxCtrlEvent
#End Region

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            ' Preset to True so an exception in any later step returns False rather than
            ' propagating.
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            uxFzgLst.QuavitoCheckBoxes = True
            uxFzgLst.QuavitoInitControl(_GtwAcc)
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgsOld)

        Select Case e.CommonGuiEventType

            ' Empty cases: these types are swallowed, as is any unlisted type.
            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.SelectedDataTyp

            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.SelcetionKdDta

            ' Forwarded with this control as sender and the original arguments.
            Case Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.SelectedFahrzeug, Weltenor.Common.Gui.TmxGuiCommonEventTypesOld.FahrzeugSelectet
                RaiseEvent QuavitoCtrlEvent(Me, e)

        End Select

    End Sub

End Class
