Imports Weltenor.Common.Gui

Partial Public Class ucTnkSonst

    ''' <summary>
    ''' Puts the page for other costs (ucChld_Sonst) into the main panel below the entry fields,
    ''' hidden until that booking type is chosen; its events reach CtrlHandling. Fills the booking
    ''' kinds in the order SetDataToBookItem and FillData number them (0 to 6) and the five columns
    ''' FillSelList fills (date, kind, text, amount, VAT rate).
    ''' </summary>
    Private Sub ucTnkSonst_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        cmbArt.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Art", .ColumnWidth = cmbArt.Width, .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text})
        cmbArt.UseHeader = False
        For Each Art As String In {"Tankbeleg", "Tankbeleg ohne Mwst. (Grenzverkehr)", "Sonstiges volle MwSt.", "Sonstiges erm. MwSt.",
                                   "Trinkgeld Fahrer (Schichtsumme)", "Trinkgeld Unternehmer (Schichtsumme) erm. MwSt.", "Trinkgeld Unternehmer (Schichtsumme) volle MwSt."}
            cmbArt.InsertItem(Art)
        Next
        lvwSel.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Dat", .Text = "Schicht vom", .ColumnWidth = 100, .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_date, .DataFormat = "dd/MM/yy"})
        lvwSel.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Art", .Text = "Buchungsart", .ColumnWidth = 120, .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text})
        lvwSel.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Txt", .Text = "Buchungstext", .ColumnWidth = 490, .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_text})
        lvwSel.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Betr", .Text = "Betrag", .ColumnWidth = 110, .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_decimal, .DataFormat = "#,##0.00", .RowAlignment = ContentAlignment.MiddleRight, .HeaderAlignment = ContentAlignment.MiddleRight})
        lvwSel.Headers.Add(New QuavitoCcListColumn With {.ColumnName = "Ust", .Text = "USt-Satz", .ColumnWidth = 80, .ColumnDataType = quavitoCciListDataTypes.QuavitoCci_DT_decimal, .DataFormat = "#,##0.0\ \%", .RowAlignment = ContentAlignment.MiddleRight, .HeaderAlignment = ContentAlignment.MiddleRight})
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
