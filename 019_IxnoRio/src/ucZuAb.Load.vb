Imports Weltenor.Common.Gui

Partial Public Class ucZuAb

    ''' <summary>
    ''' Puts the pages for the data of a trip booked by hand (ucChld_PrsData) and of a courier trip
    ''' (ucChld_BFData) into the input panel below the entry fields, hidden until a booking type
    ''' needs them. They follow the payment and type combos of this control, and their events reach
    ''' CtrlHandling.
    ''' </summary>
    Private Sub ucZuAb_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        _BaseLocPanel = New Point(txtDat.Left, txtDat.Top + txtDat.Height + 6)
        _ucPFHT = New ucChld_PrsData
        With _ucPFHT
            .Location = _BaseLocPanel
            .Visible = False
            .CmbZhlg = cmbZhlg
            .CmbArt = cmbArt
            .BearbJahr = _BearbJahr
        End With
        Panel1.Controls.Add(_ucPFHT)
        QuavitoGuiHelper.StepHandlerControling(_ucPFHT, _DelCtrlHdl, _KeyDownHdl, True)
        _ucBFHT = New ucChld_BFData
        With _ucBFHT
            .Location = _BaseLocPanel
            .Visible = False
            .CmbZhlg = cmbZhlg
            .CmbArt = cmbArt
            .BearbJahr = _BearbJahr
        End With
        Panel1.Controls.Add(_ucBFHT)
        QuavitoGuiHelper.StepHandlerControling(_ucBFHT, _DelCtrlHdl, _KeyDownHdl, True)
    End Sub

End Class
