' Shows the settlement records fetched through the gateway in a checkable list, and sends the IDs
' of the checked records from a single booking day back through the gateway for import.
' QuavitoInitControl must run first, because it stores the gateway that FillList and the OK
' handler both use, builds the columns and loads the rows. Each row keeps its record in Tag, and
' the check state of its first cell marks it for transfer; the menu items set that state in bulk.
' The OK handler turns the checked rows into a semicolon-separated ID string via MakeSelection,
' passes it on and then reloads the list.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.Point3.Kasse
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Public Class ucQuavariaExchge
    ''' <summary>
    ''' Set only by QuavitoInitControl; FillList and the OK handler call into it without checking,
    ''' so they rely on that call having happened first.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

#Region " Public Methods "

    ''' <summary>
    ''' Returns False only if something here throws, and the control is refreshed either way.
    ''' InitList and FillList catch their own exceptions, so a failed load shows a message box but
    ''' still yields True.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            InitList()
            FillList()
        Catch ex As Exception
            QuavitoInitControl = False
        Finally
            Me.Refresh()
        End Try
    End Function

#End Region

    Private Sub InitList()
        Dim LvwHead As QuavitoCcListColumn
        Try
            With LvwSel
                ' Columns are added only once, so calling QuavitoInitControl again does not
                ' duplicate headers.
                If (LvwSel.Headers.Count = 0) Then
                    .ItemHeight = 20
                    .WithMouseHover = False

                    LvwHead = New QuavitoCcListColumn
                    With LvwHead
                        .ColumnWidth = 130
                        .ColumnName = "Datum"
                        .ColumnDataType = quavitoCciListDataTypes.DatTmpCol
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Font
                        ' This column holds the checkbox that the menu handlers and MakeSelection
                        ' reach through ListItem(0).
                        .ColumnChecked = True
                        .Text = "Datum"
                        .DataFormat = "dd/MM/yy"
                    End With
                    .Headers.Add(LvwHead)

                    LvwHead = New QuavitoCcListColumn
                    With LvwHead
                        .ColumnWidth = 100
                        .ColumnName = "Betr"
                        .ColumnDataType = quavitoCciListDataTypes.CurrencyCol
                        .HeaderAlignment = ContentAlignment.MiddleCenter
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Font
                        .Text = "Umsatz ges."
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(LvwHead)

                    LvwHead = New QuavitoCcListColumn
                    With LvwHead
                        .ColumnWidth = 100
                        .ColumnName = "Rest"
                        .ColumnDataType = quavitoCciListDataTypes.CurrencyCol
                        .HeaderAlignment = ContentAlignment.MiddleCenter
                        .RowAlignment = ContentAlignment.MiddleRight
                        .HeaderFont = Font
                        .Text = "Offen"
                        .DataFormat = "#,##0.00"
                    End With
                    .Headers.Add(LvwHead)

                    LvwHead = New QuavitoCcListColumn
                    With LvwHead
                        .ColumnWidth = 280
                        .ColumnName = "Pnme"
                        .ColumnDataType = quavitoCciListDataTypes.ColString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Font
                        .Text = "Personal"
                    End With
                    .Headers.Add(LvwHead)
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub
    Private Sub FillList()
        Dim LvwItm As QuavitoCcListItem
        Dim LvwRow As QuavitoCcListRow
        Dim LvwAbrColl As QuavitoQuavariaShtAccItmCol
        Dim LvwAbrItm As QuavitoQuavariaShtAccItm
        Try
            LvwRow = Nothing
            LvwItm = Nothing
            ' Rows are cleared before the query, so a failed or empty query leaves an empty list
            ' rather than stale rows.
            LvwSel.Rows.Clear()
            ' Rows are added only when the call returns True and HasResult reports data; Result is
            ' then read as the collection of settlement items.
            If _GtwAcc.QuavariaGetAbrchngList(Nothing) Then
                If _GtwAcc.HasResult Then
                    LvwAbrColl = _GtwAcc.Result
                    For Each LvwAbrItm In LvwAbrColl
                        LvwRow = LvwSel.Rows.Add
                        ' Tag keeps the whole item, so MakeSelection can read its ID and booking
                        ' date without parsing cell text.
                        LvwRow.Tag = LvwAbrItm
                        LvwItm = LvwRow.Add(LvwAbrItm.BuchDat)
                        ' New rows start checked, so everything loaded is selected until the user
                        ' changes it.
                        LvwItm.Checked = True
                        LvwRow.Add(LvwAbrItm.UmsKmpl)
                        LvwRow.Add(LvwAbrItm.RestBetr)
                        LvwRow.Add(LvwAbrItm.PersName)
                    Next
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Fehler beim Datenabruf")
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves three menu items, and the sender decides whether every first-column
    ''' checkbox is set, cleared or toggled.
    ''' </summary>
    Private Sub tsmiSelect_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAll.Click, tsmiInv.Click, tsmiNo.Click
        Dim Row As QuavitoCcListRow
        For Each Row In LvwSel.Rows
            Select Case True
                Case sender.Equals(tsmiAll)
                    Row.ListItem(0).Checked = True
                Case sender.Equals(tsmiNo)
                    Row.ListItem(0).Checked = False
                Case sender.Equals(tsmiInv)
                    Row.ListItem(0).Checked = Not Row.ListItem(0).Checked
            End Select
        Next
        LvwSel.Refresh()
    End Sub
    Private Sub quavitoBtnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles quavitoBtnOK.Click
        Dim ResultStr As String
        ResultStr = String.Empty
        If MakeSelection(ResultStr) Then
            ' The selection string is passed along with the constant 1. The list is reloaded after
            ' success or failure so it matches the gateway's current data.
            If _GtwAcc.QuavariaImpShtData(1, ResultStr) Then
                MsgBox("Datenübernahme erfolgreich!", MsgBoxStyle.Information, "Datenaustausch Kasse <-> Fahrerabrechnung")
            Else
                MsgBox("Bei der Datenübernahme in die Kasse traten Fehler auf!", MsgBoxStyle.Information, "Datenaustausch Kasse <-> Fahrerabrechnung")
            End If
            FillList()
        End If
    End Sub

    ''' <summary>
    ''' Collects the IDs of checked rows in display order as "id;id;..." and strips the final
    ''' semicolon. All collected IDs share the booking date of the first checked row.
    ''' </summary>
    Private Function MakeSelection(ByRef ResultStr As String) As Boolean
        Dim LvwRow As QuavitoCcListRow
        Dim LvwAbrItm As QuavitoQuavariaShtAccItm
        Dim CmpDat As Date
        Dim MsgRes As MsgBoxResult
        Dim DatStr As String
        Dim ItmCnt As Integer
        DatStr = String.Empty
        ItmCnt = 0
        ResultStr = String.Empty
        For Each LvwRow In LvwSel.Rows
            If LvwRow.ListItem(0).Checked Then
                LvwAbrItm = LvwRow.Tag
                ' CmpDat starts at the Date default (year 1), so this test is true for the first
                ' checked row, which then fixes the comparison date.
                If Year(CmpDat) < 2000 Then
                    CmpDat = LvwAbrItm.BuchDat.Date
                    ResultStr &= LvwAbrItm.ID.ToString & ";"
                    ItmCnt += 1
                Else
                    ' At the first checked row with another date the user decides: No clears the
                    ' string and returns False, while Yes keeps only the IDs gathered so far and
                    ' ignores later rows. Example: checked IDs 5, 7 and 9 on days d1, d1 and d2
                    ' give "5;7;" and ItmCnt 2 when row 9 is reached, and Yes returns "5;7".
                    If CmpDat <> LvwAbrItm.BuchDat.Date Then
                        MsgRes = MsgBox("Es können nur die Abrechnungen eines Tages übertragen werden." & vbCrLf & _
                                        "Sollen die bisher gewählten " & ItmCnt.ToString & " Abrechnungen an die Kasse" & vbCrLf & _
                                        "übertragen werden?", _
                                        MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "Überschneidung von Buchungsdaten!")
                        If MsgRes = MsgBoxResult.No Then
                            ResultStr = String.Empty
                            Return False
                        Else
                            ResultStr = ResultStr.Substring(0, ResultStr.Length - 1)
                            Return True
                        End If
                    Else
                        ResultStr &= LvwAbrItm.ID.ToString & ";"
                        ItmCnt += 1
                    End If
                End If
            End If
        Next
        ' With no row checked the string stays empty, so False is returned and the OK handler
        ' sends nothing.
        If ResultStr.Length = 0 Then
            Return False
        End If
        ' When all dates match, "5;7;9;" becomes "5;7;9".
        ResultStr = ResultStr.Substring(0, ResultStr.Length - 1)
        Return True
    End Function

End Class
