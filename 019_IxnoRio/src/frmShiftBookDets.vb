' Shows a shift's booking items in a three-column list of text, incoming and outgoing amounts,
' with a footer row that totals both amount columns. QuavitoInitControl builds the columns through
' InitList, then adds a row only for items whose RelationID is blank or starts with "!=>",
' choosing the amount column by the sign of Multiplier.
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc
Public Class frmShiftBookDets

#Region "   *** List ***"
#Region "      * Init *"
    ''' <summary>
    ''' Returns early once headers exist, so repeated calls add no duplicate columns; footers are
    ''' added in the same pass and share that guard.
    ''' </summary>
    Private Sub InitList()

        If lvwSel.Headers.Count > 0 Then Exit Sub

        Dim NewHead As QuavitoCcListColumn

        NewHead = New QuavitoCcListColumn
        With NewHead
            .ColumnWidth = 520
            .ColumnName = "txt"
            .ColumnDataType = quavitoCciListDataTypes.tcldString
            .HeaderAlignment = ContentAlignment.MiddleLeft
            .RowAlignment = ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Buchungstext"
        End With
        lvwSel.Headers.Add(NewHead)

        ' Numeric columns use "#,##0.00", so 1234.5 shows as 1,234.50 with the current culture's
        ' separators.
        NewHead = New QuavitoCcListColumn
        With NewHead
            .ColumnWidth = 100
            .ColumnName = "Zu"
            .ColumnDataType = quavitoCciListDataTypes.tcldNumeric
            .HeaderAlignment = ContentAlignment.BottomRight
            .RowAlignment = ContentAlignment.MiddleRight
            .HeaderFont = Me.Font
            .Text = "Zugang"
            .DataFormat = "#,##0.00"
        End With
        lvwSel.Headers.Add(NewHead)

        NewHead = New QuavitoCcListColumn
        With NewHead
            .ColumnWidth = 100
            .ColumnName = "Ab"
            .ColumnDataType = quavitoCciListDataTypes.tcldNumeric
            .HeaderAlignment = ContentAlignment.BottomRight
            .RowAlignment = ContentAlignment.MiddleRight
            .HeaderFont = Me.Font
            .Text = "Abgang"
            .DataFormat = "#,##0.00"
        End With
        lvwSel.Headers.Add(NewHead)

        'Footer
        NewHead = New QuavitoCcListColumn
        With NewHead
            .ColumnWidth = 520
            .ColumnName = "txt"
            .ColumnDataType = quavitoCciListDataTypes.tcldString
            .HeaderAlignment = ContentAlignment.MiddleRight
            .RowAlignment = ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Summen:"
        End With
        lvwSel.Footers.Add(NewHead)

        NewHead = New QuavitoCcListColumn
        With NewHead
            .ColumnWidth = 100
            .ColumnName = "Zu"
            .ColumnDataType = quavitoCciListDataTypes.tcldNumeric
            .HeaderAlignment = ContentAlignment.BottomRight
            .RowAlignment = ContentAlignment.MiddleRight
            .HeaderFont = Me.Font
            .Text = ""
            .DataFormat = "#,##0.00"
        End With
        lvwSel.Footers.Add(NewHead)

        NewHead = New QuavitoCcListColumn
        With NewHead
            .ColumnWidth = 100
            .ColumnName = "Ab"
            .ColumnDataType = quavitoCciListDataTypes.tcldNumeric
            .HeaderAlignment = ContentAlignment.BottomRight
            .RowAlignment = ContentAlignment.MiddleRight
            .HeaderFont = Me.Font
            .Text = ""
            .DataFormat = "#,##0.00"
        End With
        lvwSel.Footers.Add(NewHead)

    End Sub
#End Region
#End Region

    ''' <summary>
    ''' InitList runs before the null check, so the columns exist even with no data. Rows are
    ''' appended without clearing, so each call adds to what is already listed.
    ''' </summary>
    Friend Sub QuavitoInitControl(ByVal Data As DataTransportClasses.ShiftTripMovement.TmxShiftAddBookItemCol)
        InitList()


        If Data Is Nothing Then Exit Sub

        If Data.Count > 0 Then
            Try
                Dim newRow As QuavitoCcListRow = Nothing
                Dim SumAmount, SumVal As Decimal
                SumAmount = 0 : SumVal = 0
                For Each AddBookItem As DataTransportClasses.ShiftTripMovement.QuavitoShiftAddBookItem In Data
                    newRow = Nothing
                    If AddBookItem.RelationID.Trim.Length = 0 Then
                        newRow = lvwSel.Rows.Add
                    ElseIf AddBookItem.RelationID.StartsWith("!=>") Then
                        newRow = lvwSel.Rows.Add
                    End If
                    If Not newRow Is Nothing Then
                        newRow.Add(AddBookItem.Labelling)
                        ' Multiplier above zero puts Amount in the incoming column; zero or below
                        ' puts its absolute value in the outgoing column and adds Amount * -1 to
                        ' SumVal, so an Amount of -25 shows 25.00 and raises SumVal by 25.
                        If AddBookItem.Multiplier > 0 Then
                            newRow.Add(AddBookItem.Amount)
                            SumAmount += AddBookItem.Amount
                            ' A blank cell keeps three cells per row so each amount lands under
                            ' its own column.
                            newRow.Add(" ")
                        Else
                            newRow.Add(" ")
                            newRow.Add(Math.Abs(AddBookItem.Amount))
                            SumVal += (AddBookItem.Amount * -1)
                        End If
                    End If
                Next
                ' Only reached with at least one item, so an empty collection leaves both footer
                ' totals blank.
                lvwSel.Footers(1).Text = SumAmount.ToString("#,##0.00")
                lvwSel.Footers(2).Text = SumVal.ToString("#,##0.00")
            Catch ex As Exception
                QuavitoMsgBox.ShowHint("Die Buchungen konnten nicht vollständig gelesen werden." & vbCrLf & ex.Message, "Verarbeitungsfehler", ucQuavitoMsg.SymbolMode.Warning)
            Finally
                lvwSel.Redraw()
            End Try
        End If

    End Sub

End Class
