''' <summary>
''' Takes the Weltenor.Common.Gui args type, not the QuavitoMainSelectEventArgs class declared
''' alongside the list-selection handler.
''' </summary>
Friend Delegate Sub QuavitoMainSelectEventHandler(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoMainSelectEventArgs)
