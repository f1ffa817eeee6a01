''' <summary>
''' Shows a month's list of gross-pay rows per person, with check boxes that the context menu sets.
''' The month is kept in _CrntMonth and the year comes from the gateway's WorkYear, or from the
''' current year before a gateway is set. Every change of lblMonth's text refills the list through
''' its TextChanged handler, so the month buttons only need to update the label. TmxInitControl must
''' supply a gateway before FillList can add rows, since FillList reads WorkYear and ListOfPersons
''' from it, and FillList adds values in the same order as InitList's six columns.
''' </summary>
Public Class ucChldBrtLPrn
    Private _GtwAcc As QuavitoGateWayAccess
  
#Region "Private Decl"

  ''' <summary>
  ''' Starts at the month before today, so in January it is 12, while the year shown still comes
  ''' from WorkYear or the current year and is not moved back.
  ''' </summary>
  Dim _CrntMonth As Integer = Now.AddMonths(-1).Month

#End Region

#Region "Public Subs"

  ''' <summary>
  ''' Returns False only if a step throws. The order matters: the columns exist before any row is
  ''' added, and _GtwAcc is set before the label changes, because the label's TextChanged handler
  ''' calls FillList, which reads _GtwAcc.
  ''' </summary>
  Friend Function TmxInitControl(ByVal GtwAcc As TmxGateWayAccess) As Boolean
    Dim Erg As Boolean
    Try
      Erg = True
      InitList()
      _GtwAcc = GtwAcc
      Me.lblMonth.Text = MonthName(_CrntMonth) & " " & _GtwAcc.WorkYear.ToString
      ' TextChanged only fires when the text actually differs, so this explicit call still fills
      ' the list when the label already showed the same month and year.
      FillList()
      Me.Refresh()
    Catch ex As Exception
      Erg = False
    End Try
    Return Erg
  End Function

#End Region

#Region "PrivateSubs"

  Private Sub ucChldBrtLPrn_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' InitList also runs from TmxInitControl, and its Headers.Count check keeps the columns from
    ' being added twice. Without a gateway, the label change below still calls FillList, which
    ' throws while building the date before it clears any rows.
    InitList()
    If _GtwAcc IsNot Nothing Then
      Me.lblMonth.Text = MonthName(_CrntMonth) & " " & _GtwAcc.WorkYear.ToString
    Else
      Me.lblMonth.Text = MonthName(_CrntMonth) & " " & Now.Year.ToString
    End If
  End Sub

  ''' <summary>
  ''' The month wraps between 12 and 1 without changing WorkYear, so stepping back from month 1
  ''' shows month 12 of the same year. Without a gateway the label shows the current year.
  ''' </summary>
  Private Sub btnMonHdl_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMonAuf.Click, btnMonAb.Click
    ' Both buttons share this handler, and Select Case True runs the first Case whose comparison
    ' with the sender is True.
    Dim Sndr As Weltenor.Common.Gui.ccQuavitoButton = CType(sender, Weltenor.Common.Gui.ccQuavitoButton)
    Select Case True
      Case Sndr.Equals(btnMonAb)
        _CrntMonth -= 1
        If _CrntMonth < 1 Then
          _CrntMonth = 12
        End If
      Case Sndr.Equals(btnMonAuf)
        _CrntMonth += 1
        If _CrntMonth > 12 Then
          _CrntMonth = 1
        End If

    End Select
    ' Only the label is updated here, because its TextChanged handler does the refill for the new
    ' month.
    If _GtwAcc IsNot Nothing Then
      Me.lblMonth.Text = MonthName(_CrntMonth) & " " & _GtwAcc.WorkYear.ToString
    Else
      Me.lblMonth.Text = MonthName(_CrntMonth) & " " & Now.Year.ToString
    End If
  End Sub

  Private Sub InitList()
    Dim NeuHead As Weltenor.Common.Gui.QuavitoCcListColumn

    Try
      With Me.lvwSel
        ' Acts as a one-time guard, so repeated calls leave the existing six columns untouched.
        If .Headers.Count = 0 Then
          .ContextMenuStrip = Me.cmsList
          .WithMouseHover = False

          'Header1
          NeuHead = New Weltenor.Common.Gui.QuavitoCcListColumn
          With NeuHead
            ' The check box on this first column is what the context-menu handlers reach through
            ' ListItem(0).
            .ColumnChecked = True
            .ColumnWidth = 300
            .ColumnName = "Name"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.clStrng
            .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Name"
            .DataFormat = ""
          End With
          .Headers.Add(NeuHead)

          'Header2
          NeuHead = New Weltenor.Common.Gui.QuavitoCcListColumn
          With NeuHead
            .ColumnWidth = 130
            .ColumnName = "von"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.clDate
            .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Von"
            .DataFormat = "dd/MM/yyyy"
          End With
          .Headers.Add(NeuHead)

          'Header3
          NeuHead = New Weltenor.Common.Gui.QuavitoCcListColumn
          With NeuHead
            .ColumnWidth = 130
            .ColumnName = "bis"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.clDate
            .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Bis"
            .DataFormat = "dd/MM/yyyy"
          End With
          .Headers.Add(NeuHead)

          'Header4
          NeuHead = New Weltenor.Common.Gui.QuavitoCcListColumn
          With NeuHead
            .ColumnWidth = 100
            ' The Akt menu handlers look this column up by name to find the "aktuell" rows.
            .ColumnName = "state"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.clStrng
            .HeaderAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .RowAlignment = System.Drawing.ContentAlignment.MiddleLeft
            .HeaderFont = Me.Font
            .Text = "Status"
          End With
          .Headers.Add(NeuHead)

          'Header5
          NeuHead = New Weltenor.Common.Gui.QuavitoCcListColumn
          With NeuHead
            .ColumnWidth = 80
            .ColumnName = "Vers"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.clIntgr
            .HeaderAlignment = System.Drawing.ContentAlignment.MiddleRight
            .RowAlignment = System.Drawing.ContentAlignment.MiddleRight
            .HeaderFont = Me.Font
            .Text = "Vers."
            .DataFormat = "#,##0"
          End With
          .Headers.Add(NeuHead)

          'Header6
          NeuHead = New Weltenor.Common.Gui.QuavitoCcListColumn
          With NeuHead
            .ColumnWidth = 160
            .ColumnName = "BrtLhn"
            .ColumnDataType = Weltenor.Common.Gui.quavitoCciListDataTypes.clIntgr
            .HeaderAlignment = System.Drawing.ContentAlignment.MiddleRight
            .RowAlignment = System.Drawing.ContentAlignment.MiddleRight
            .HeaderFont = Me.Font
            .Text = "Bruttolohn"
            .DataFormat = "#,##0.00"
          End With
          .Headers.Add(NeuHead)

        End If
      End With
    Catch ex As Exception

    End Try
  End Sub

  Private Sub FillList()
    Dim strPerson As String
    Dim Von, Bis As Date
    Dim NeuItem As Weltenor.Common.Gui.QuavitoCcListItem
    Dim NeuRow As Weltenor.Common.Gui.QuavitoCcListRow
    Try
      NeuRow = Nothing
      NeuItem = Nothing
      ' Builds the first day of the shown month in WorkYear. A gateway of Nothing throws here,
      ' before the rows are cleared, so the previous rows stay.
      Von = New Date(_GtwAcc.WorkYear, _CrntMonth, 1)
      ' Moves one month ahead and back one day to get the month's last day, e.g. Von 1 February in
      ' a leap year gives 1 March minus one day, which is 29 February.
      Bis = Von.AddMonths(1).AddDays(-1)
      strPerson = String.Empty
      Me.lvwSel.Rows.Clear()
      ' A Nothing entry gives an empty name. An exception while reading ListOfPersons jumps to the
      ' Catch, and the rows added up to that point remain.
      strPerson = GetDrvrNme(_GtwAcc.ListOfPersons(1))
      'Row1
      NeuRow = Me.lvwSel.Rows.Add
      ' Values go in column order: name, from, to, status, Vers, gross pay. A different order
      ' would put values under the wrong headers and formats.
      With NeuRow
        .Add(strPerson)
        .Add(Von)
        .Add(Bis)
        .Add("aktuell")
        .Add(3)
        .Add(1385.26)
      End With

      'Row1a
      NeuRow = Me.lvwSel.Rows.Add
      With NeuRow
        ' Rows with status "storno" are flagged IsStrikeOut, and only rows whose status is
        ' "aktuell" are picked by the Akt menu items.
        .IsStrikeOut = True
        .Add(strPerson)
        .Add(Von)
        .Add(Bis)
        .Add("storno")
        .Add(2)
        .Add(1137.54)
      End With

      'Row2
      NeuRow = Me.lvwSel.Rows.Add
      With NeuRow
        .IsStrikeOut = True
        .Add(strPerson)
        .Add(Von)
        .Add(Bis)
        .Add("storno")
        .Add(1)
        .Add(2375.98)
      End With

      strPerson = GetDrvrNme(_GtwAcc.ListOfPersons(3))
      'Row3
      NeuRow = Me.lvwSel.Rows.Add
      With NeuRow
        .Add(strPerson)
        .Add(Von)
        .Add(Bis)
        .Add("aktuell")
        .Add(1)
        .Add(1546.28)
      End With

      strPerson = GetDrvrNme(_GtwAcc.ListOfPersons(8))
      'Row4
      NeuRow = Me.lvwSel.Rows.Add
      With NeuRow
        .Add(strPerson)
        .Add(Von)
        .Add(Bis)
        .Add("aktuell")
        .Add(2)
        .Add(1002.37)
      End With

      strPerson = GetDrvrNme(_GtwAcc.ListOfPersons(8))
      'Row5
      NeuRow = Me.lvwSel.Rows.Add
      With NeuRow
        .IsStrikeOut = True
        .Add(strPerson)
        .Add(Von)
        .Add(Bis)
        .Add("storno")
        .Add(1)
        .Add(822.79)
      End With

    Catch ex As Exception

    End Try
    ' Runs even after a caught exception, so a partly filled list is still shown.
    Me.lvwSel.Refresh()
  End Sub

  Private Sub lblMonth_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblMonth.TextChanged
    ' Fires for every label change, whether from the month buttons, Load or TmxInitControl, so the
    ' list always matches the month and year shown.
    FillList()
  End Sub

  ''' <summary>
  ''' Builds "PersNr - NachName" plus an initial. A first name adds ", X." with X its first
  ''' letter, and an empty one adds nothing.
  ''' Nothing or any exception gives an empty string.
  ''' </summary>
  Private Function GetDrvrNme(ByVal Pers As PersListItem) As String
    Dim Erg As String
    Dim Vorname As String
    Try
      If Pers Is Nothing Then
        Erg = String.Empty
      Else
        Vorname = Pers.VorName
        If Vorname.Length > 0 Then
          Vorname = ", " & Vorname.Substring(0, 1) & "."
        End If
        Erg = Pers.PersNr.ToString & " - " & Pers.NachName & Vorname
      End If
    Catch ex As Exception
      Erg = String.Empty
    End Try
    Return Erg
  End Function

  Private Sub tsmiAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAll.Click
    For Each Row As Weltenor.Common.Gui.QuavitoCcListRow In Me.lvwSel.Rows
      ' Checks every row, whatever its status.
      Row.ListItem(0).Checked = True
    Next
    Me.lvwSel.Refresh()
  End Sub

  Private Sub tsmiInv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiInv.Click
    For Each Row As Weltenor.Common.Gui.QuavitoCcListRow In Me.lvwSel.Rows
      ' Flips each row on its own, e.g. two checked rows and one unchecked become two unchecked
      ' and one checked.
      Row.ListItem(0).Checked = Not Row.ListItem(0).Checked
    Next
    Me.lvwSel.Refresh()
  End Sub

  Private Sub tsmiNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiNone.Click
    For Each Row As Weltenor.Common.Gui.QuavitoCcListRow In Me.lvwSel.Rows
      Row.ListItem(0).Checked = False
    Next
    Me.lvwSel.Refresh()
  End Sub

  Private Sub tsmiAktAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAktAll.Click
    For Each Row As Weltenor.Common.Gui.QuavitoCcListRow In Me.lvwSel.Rows
      ' Lowercasing the status also matches "Aktuell". Every other row is unchecked, so afterwards
      ' exactly the "aktuell" rows are checked.
      If CStr(Row.ListItem("state").Value).ToLower.Equals("aktuell") Then
        Row.ListItem(0).Checked = True
      Else
        Row.ListItem(0).Checked = False
      End If
    Next
    Me.lvwSel.Refresh()
  End Sub

  Private Sub tsmiAktInv_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAktInv.Click
    For Each Row As Weltenor.Common.Gui.QuavitoCcListRow In Me.lvwSel.Rows
      If CStr(Row.ListItem("state").Value).ToLower.Equals("aktuell") Then
        ' Only "aktuell" rows are flipped, and all other rows are forced off, so no "storno" row
        ' stays checked.
        Row.ListItem(0).Checked = Not Row.ListItem(0).Checked
      Else
        Row.ListItem(0).Checked = False
      End If
    Next
    Me.lvwSel.Refresh()
  End Sub

  Private Sub tsmiAktNone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles tsmiAktNone.Click
    For Each Row As Weltenor.Common.Gui.QuavitoCcListRow In Me.lvwSel.Rows
      ' Clears every row regardless of status, with the same effect as tsmiNone.
      Row.ListItem(0).Checked = False
    Next
    Me.lvwSel.Refresh()
  End Sub


#End Region

End Class
