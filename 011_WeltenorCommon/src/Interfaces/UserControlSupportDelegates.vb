Namespace Interfaces
    ''' <summary>Event-Methode für Aufgaben des UserControls an dessen Aufrufer</summary>
    Public Delegate Sub QuavitoUiCtrlMainEventHandler(ByVal sender As Object, ByRef e As QuavitoUICtrlMainEventArgs)

    ''' <summary>
    '''   Event-Methode für Aufgaben des UserControls an den Parent des UserControls.
    ''' </summary>
    Public Delegate Sub QuavitoUiCtrlRefeshEventHandler(ByVal sender As Object, ByRef e As QuavitoUICtrlRefreshEventArgs)
End Namespace
