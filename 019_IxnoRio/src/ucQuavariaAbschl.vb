Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports Weltenor.Common.DataAcc.DataTransportClasses.Misc

''' <summary>
''' Page "Abschlüsse" of the cash book (ucQuavariaMain): lists the closings of the cash account
''' (ID 1, as on the booking page) and makes a new closing up to a chosen date through the gateway.
''' </summary>
Public Class ucQuavariaAbschl

    Private _GtwAcc As QuavitoGateWayAccess
    Private _CrntBook As TmxQuavariaKonto

    Public Sub New()
        InitializeComponent()
        InitList()
    End Sub

    ''' <summary>Takes the gateway and the cash account and lists its closings.</summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            _GtwAcc = GtwAcc
            _CrntBook = Nothing
            For Each Kto As TmxQuavariaKonto In _GtwAcc.ListCashAccnts
                If Kto.ID = 1 Then
                    _CrntBook = Kto
                    Exit For
                End If
            Next
            dtpClose.Value = Now.Date.AddDays(-1)
            FillList()
            Return _CrntBook IsNot Nothing
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Name of a closing by its record type (SatzArt), empty for other records.</summary>
    Private Shared Function ClosingName(ByVal Book As TmxQuavariaBookItem) As String
        Select Case Book.SatzArt
            Case 1000 To 1999 : Return "Tagesabschluss"
            Case 2100 To 2199 : Return "Monatsabschluss"
            Case 2200 To 2299 : Return "Quartalsabschluss"
            Case 2300 To 2399 : Return "Halbjahresabschluss"
            Case Else : Return String.Empty
        End Select
    End Function

    Private Sub InitList()
        Dim Col As QuavitoCcListColumn
        Dim Cols() As String = {"Datum", "Abschluss", "Eingang", "Ausgang", "Saldo"}
        For Idx As Integer = 0 To Cols.Length - 1
            Col = New QuavitoCcListColumn
            With Col
                .ColumnName = Cols(Idx)
                .Text = Cols(Idx)
                Select Case Idx
                    Case 0
                        .ColumnWidth = 100
                        .ColumnDataType = quavitoCciListDataTypes.Date
                        .DataFormat = "dd.MM.yyyy"
                    Case 1
                        .ColumnWidth = 200
                        .ColumnDataType = quavitoCciListDataTypes.Text
                    Case Else
                        .ColumnWidth = 120
                        .ColumnDataType = quavitoCciListDataTypes.Numeric
                        .DataFormat = "#,##0.00"
                        .HeaderAlignment = ContentAlignment.MiddleRight
                        .RowAlignment = ContentAlignment.MiddleRight
                End Select
            End With
            lvwSel.Headers.Add(Col)
        Next
    End Sub

    ''' <summary>
    ''' Lists the closing records of the cash account, newest first. Income and expense follow the
    ''' account's EingSoll flag as on the booking page.
    ''' </summary>
    Private Sub FillList()
        Try
            lvwSel.Rows.Clear()
            If _CrntBook Is Nothing Then Exit Sub
            If Not _GtwAcc.QuavariaGetBuchList(_CrntBook.ID) OrElse Not _GtwAcc.HasResult Then Exit Sub
            Dim Books As TmxQuavariaBookItemCol = CType(_GtwAcc.Result, TmxQuavariaBookItemCol)
            For Idx As Integer = Books.Count - 1 To 0 Step -1
                Dim Book As TmxQuavariaBookItem = Books(Idx)
                If Book.IsDel OrElse ClosingName(Book).Length = 0 Then Continue For
                Dim Row As QuavitoCcListRow = lvwSel.Rows.Add
                With Row
                    .Tag = Book
                    .Add(Book.DatBuch)
                    .Add(ClosingName(Book))
                    If _CrntBook.EingSoll Then
                        .Add(Book.SollB)
                        .Add(Book.HabenB)
                        .Add(Book.SollB - Book.HabenB)
                    Else
                        .Add(Book.HabenB)
                        .Add(Book.SollB)
                        .Add(Book.HabenB - Book.SollB)
                    End If
                End With
            Next
        Catch ex As Exception
        Finally
            lvwSel.Redraw()
        End Try
    End Sub

    ''' <summary>
    ''' Makes a closing up to the chosen date after asking, shows the server's error code when it
    ''' refuses, and lists the closings again.
    ''' </summary>
    Private Sub btnClose_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgs) Handles btnClose.QuavitoCtrlEvent
        If _GtwAcc Is Nothing OrElse _CrntBook Is Nothing Then Exit Sub
        Dim CloseDate As Date = dtpClose.Value.Date
        If MsgBox(String.Concat("Abschluss bis einschließlich ", CloseDate.ToString("dd.MM.yyyy"), " erstellen?", vbCrLf, vbCrLf,
                                "Nach dem Abschluss sind für diesen Zeitraum keine Buchungen mehr möglich."),
                  MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Abschluss erstellen") <> MsgBoxResult.Yes Then Exit Sub
        If _GtwAcc.QuavariaGenClosure(CloseDate, _CrntBook) AndAlso _GtwAcc.HasResult AndAlso TypeOf _GtwAcc.Result Is TmxDbAccResult Then
            Dim Res As TmxDbAccResult = DirectCast(_GtwAcc.Result, TmxDbAccResult)
            If Res.RetCode <> 1 Then
                MsgBox(String.Concat("Fehlernummer: ", Res.RetCode.ToString, vbCrLf, "Fehlerbeschreibung: ", vbCrLf, vbCrLf, Res.RetMsg),
                       MsgBoxStyle.Exclamation, "Fehler beim Erstellen des Abschlusses")
            End If
        End If
        FillList()
    End Sub

End Class
