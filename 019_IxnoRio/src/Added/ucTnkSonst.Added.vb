Imports Weltenor.Common.Gui

Partial Public Class ucTnkSonst

    ''' <summary>
    ''' Puts the page for other costs (ucChld_Sonst) into the main panel below the entry fields,
    ''' hidden until that booking type is chosen; its events reach CtrlHandling.
    ''' </summary>
    Private Sub ucTnkSonst_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        _BaseLocPanel = New Drawing.Point(cmbZuord.Left, cmbZuord.Top + cmbZuord.Height + 6)
        _ucSonst = New ucChld_Sonst
        With _ucSonst
            .Location = _BaseLocPanel
            .Visible = False
            .BearbJahr = _BearbJahr
        End With
        PnlMain.Controls.Add(_ucSonst)
        QuavitoGuiHelper.StepHandlerControling(_ucSonst, _DelCtrlHdl, _KeyDownHdl, True)
    End Sub

End Class
