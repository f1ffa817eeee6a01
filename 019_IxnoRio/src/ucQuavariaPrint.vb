' Lists printable cash-book extracts for the cash account with ID 1 and turns a double-clicked
' entry into a PDF that is saved and then opened. QuavitoInitControl finds that account, builds
' the two list columns once and fills the rows. Row 0 is always a synthetic "Gesamtausgabe" entry,
' and each later row carries its book item in Tag. On confirmation, the double-click handler asks
' the gateway for the PDF bytes, and DsplResult writes them under a name derived from the item
' type and date. Every method relies on _GtwAcc and _CrntBook, so QuavitoInitControl has to
' succeed first.
Imports System.Windows.Forms
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataTransportClasses.Kasse
Imports System.Windows.Forms.ToolTip
Imports Weltenor.Common
Public Class ucQuavariaPrint
    Private _GtwAcc As QuavitoGateWayAccess

#Region "Declarations"
    ''' <summary>
    ''' This is the cash account whose ID feeds both the selection query and the PDF request. It is
    ''' set only by QuavitoInitControl.
    ''' </summary>
    Private _CrntBook As QuavitoQuavariaKonto

#End Region

#Region "Initialisation"

    Private Sub InitList()
        Try


            ' Columns are added only on the first call, so calling QuavitoInitControl again does
            ' not duplicate them.
            If lvwSel.Headers.Count = 0 Then
                ' Initializing Kassen-Konten Control
                '-------------------------------------
                With lvwSel
                    .ItemHeight = 20
                    .WithMouseHover = False

                    Dim pColTg = New QuavitoCcListColumn
                    With pColTg
                        .ColumnWidth = 100
                        .ColumnName = "Datum"
                        .ColumnDataType = quavitoCciListDataTypes.clDtDate
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .ColumnChecked = False
                        .Text = "Datum"
                        .DataFormat = "dd/MM/yy"
                    End With
                    .Headers.Add(pColTg)

                    Dim pColtR = New QuavitoCcListColumn
                    With pColtR
                        .ColumnWidth = 300
                        .ColumnName = "Art"
                        .ColumnDataType = quavitoCciListDataTypes.clDtString
                        .HeaderAlignment = ContentAlignment.MiddleLeft
                        .RowAlignment = ContentAlignment.MiddleLeft
                        .HeaderFont = Me.Font
                        .Text = "Art"
                    End With
                    .Headers.Add(pColtR)
                End With
            End If


        Catch ex As Exception

        End Try
    End Sub

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try

            QuavitoInitControl = True
            _GtwAcc = GtwAcc

            ' Takes the first account with ID 1. Without such an account the method returns False
            ' before any columns or rows exist.
            For Each pGtw As QuavitoQuavariaKonto In _GtwAcc.ListCashAccnts
                If pGtw.ID = 1 Then
                    _CrntBook = pGtw
                    Exit For
                End If

            Next

            If _CrntBook Is Nothing Then
                Return False
            End If

            Call InitList()

            Call FillList()

            Me.Refresh()

        Catch ex As Exception
            ' Exceptions from the lookup, list setup or filling are reported only as a False
            ' result.
            QuavitoInitControl = False
        End Try

    End Function


#End Region

#Region "DataFuncs & Events"

    Private Sub FillList()
        Try

            Dim pLBks As QuavitoQuavariaBookItemCol = Nothing

            ' If the query returns False, pLBks stays Nothing, and the For Each below throws into
            ' the empty Catch. The list then shows only the total row. A successful query with no
            ' result gives an empty collection and the same single row.
            If _GtwAcc.QuavariaGetPrnSelect(_CrntBook.ID) Then
                If _GtwAcc.HasResult Then
                    pLBks = _GtwAcc.Result
                Else
                    pLBks = New QuavitoQuavariaBookItemCol
                End If
            End If

            lvwSel.Rows.Clear()
            '-----------------------------------
            Dim pNewRow As QuavitoCcListRow = lvwSel.Rows.Add()
            pNewRow.Add(Now.Date)
            pNewRow.Add("Gesamtausgabe")

            Dim pBDsc As String = String.Empty

            For Each pBItm As QuavitoQuavariaBookItem In pLBks
                pBDsc = String.Empty

                ' SatzArt ranges map to descriptions. 1000–1999 is a daily closing. 2101–2112 is a
                ' month closing, where subtracting 2100 gives the month number, so 2103 shows the
                ' name of month 3. 2201–2204 are quarters and 2301–2302 are half-years. Any other
                ' code leaves pBDsc empty, and that item is not listed.
                Select Case pBItm.SatzArt
                    Case 1000 To 1999
                        pBDsc = "Tagesabschluß"
                    Case 2101 To 2112
                        pBDsc = "Monatsabschluß " & MonthName(pBItm.SatzArt - 2100, False)
                    Case 2201 To 2204
                        Select Case pBItm.SatzArt - 2200
                            Case 1
                                pBDsc = "Abschluß erstes Quartal"
                            Case 2
                                pBDsc = "Abschluß zweites Quartal"
                            Case 3
                                pBDsc = "Abschluß drittes Quartal"
                            Case 4
                                pBDsc = "Abschluß viertes Quartal"
                        End Select

                    Case 2301 To 2302
                        Select Case pBItm.SatzArt - 2300
                            Case 1
                                pBDsc = "Abschluß erstes Halbjahr"
                            Case 2
                                pBDsc = "Abschluß zweites Halbjahr"
                        End Select

                End Select

                If Not String.IsNullOrEmpty(pBDsc) Then
                    pNewRow = lvwSel.Rows.Add()
                    pNewRow.Add(pBItm.DatBuch)
                    pNewRow.Add(pBDsc)
                    ' The handler below reads the book item back from Tag to get its type and
                    ' booking date.
                    pNewRow.Tag = pBItm
                End If

            Next

        Catch ex As Exception

        End Try

        ' The refresh sits outside the Try, so it runs even when filling stops on an exception.
        lvwSel.Refresh()
    End Sub

    Private Sub lvwSel_QuavitoRowDoubleClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles lvwSel.QuavitoRowDoubleClicked
        If Not e.Row Is Nothing Then
            Try
                Dim pDate As Date
                Dim BkType As Integer
                Dim pMsg As String = String.Empty

                Dim pRSult As MsgBoxResult

                '---------------------------------------
                If e.Row.Index = 0 Then
                    pMsg = "Möchten Sie das gesamte Kassenbuch jetzt ausdrucken?"
                    pDate = Now
                    BkType = 2400
                Else
                    Dim pBItm As QuavitoQuavariaBookItem = e.Row.Tag
                    BkType = pBItm.SatzArt
                    pDate = pBItm.DatBuch

                    Select Case pBItm.SatzArt
                        Case 1000 To 1999
                            pMsg = "Möchten Sie das Kassenbuch vom " & pBItm.DatBuch.ToString("dd/MM/yyyy") & " jetzt ausdrucken ?"
                        Case 2101 To 2112
                            pMsg = "Möchten Sie das Kassenbuch vom Monat " & MonthName(pBItm.SatzArt - 2100, False) & " jetzt ausdrucken ?"
                        Case 2201
                            pMsg = "Möchten Sie das Kassenbuch des ersten Quartals jetzt ausdrucken ?"
                        Case 2202
                            pMsg = "Möchten Sie das Kassenbuch des zweiten Quartals jetzt ausdrucken ?"
                        Case 2203
                            pMsg = "Möchten Sie das Kassenbuch des dritten Quartals jetzt ausdrucken ?"
                        Case 2204
                            pMsg = "Möchten Sie das Kassenbuch des vierten Quartals jetzt ausdrucken ?"
                        Case 2301
                            pMsg = "Möchten Sie das Kassenbuch des ersten Halbjahres jetzt ausdrucken ?"
                        Case 2302
                            pMsg = "Möchten Sie das Kassenbuch des zweiten Halbjahres jetzt ausdrucken ?"
                    End Select
                End If


                ' DefaultButton2 makes "No" the default, so pressing Enter does not start a print.
                pRSult = MsgBox(pMsg, (MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2), "Drucknachfrage")
                If pRSult = MsgBoxResult.Yes Then
                    ' The account ID, the chosen row's type (2400 for the whole book) as the interval
                    ' code and EingSoll go into the request. The chosen date shapes the file name below.
                    If _GtwAcc.GetPdfOFQuavariaCashBook(_CrntBook.ID, BkType, _CrntBook.EingSoll) Then
                        ' DsplResult is called only when the request succeeded and returned data;
                        ' otherwise nothing happens, without any message.
                        If _GtwAcc.HasResult Then
                            Call DsplResult(pDate, BkType)
                        End If
                    End If
                End If

            Catch ex As Exception
                ' Errors from the request or from reading the row are shown with their exception
                ' message.
                QuavitoMsgBox.ShowError(Me, "Druckfehler", ex.Message, "", Nothing, ucQuavitoMsg.SymbolMode.[Error])
            End Try
        End If

    End Sub


    Private Sub DsplResult(ByVal Datum As Date, ByVal BkType As Integer)

        Dim pSuccess As Boolean = False
        Dim pErr As New QuavitoDataPathHandler(True)
        pErr.Owner = Me
        ' File names are appended straight onto this directory string with no separator added, so
        ' it has to end with one.
        Dim pPath As String = _GtwAcc.DirExptOutkasse

        Try

            ' The name follows the type. 1000–1999 gives Kasse_<yyyy_MM_dd>_Tag.pdf, and the
            ' escaped underscores in the format are literal. Months give Kasse_<year>_<month
            ' name>.pdf. Quarters give, for example, Kasse_<year>_Quartal3.pdf for type 2203, and
            ' half-years use _HalbjN. Type 2400 gives Kasse_<year>_Gesamt.pdf using the current
            ' year.
            Select Case BkType
                Case 1000 To 1999
                    pPath &= "Kasse_" & Datum.ToString("yyyy\_MM\_dd") & "_Tag.pdf"
                Case 2101 To 2112
                    pPath &= "Kasse_" & Datum.ToString("yyyy") & "_" & MonthName(BkType - 2100, False) & ".pdf"
                Case 2201 To 2204
                    pPath &= "Kasse_" & Datum.ToString("yyyy") & "_Quartal" & (BkType - 2200).ToString & ".pdf"
                Case 2301 To 2302
                    pPath &= "Kasse_" & Datum.ToString("yyyy") & "_Halbj" & (BkType - 2300).ToString & ".pdf"
                Case 2400
                    pPath &= "Kasse_" & Datum.ToString("yyyy") & "_Gesamt.pdf"

            End Select

            ' pSuccess stays False if building the path or writing throws, and that suppresses
            ' opening the file below.
            pSuccess = pErr.WriteFile(_GtwAcc.Result, pPath)


        Catch ex As Exception

        Finally
            Me.Cursor = Cursors.Default
        End Try

        If pSuccess Then
            Try
                ' Opens the written PDF with whatever program the system associates with the file.
                ' A failure is reported with the full path.
                Process.Start(pPath)

            Catch ex As Exception
                Dim pExplication As String = "Die PDF-Datei" & vbCrLf & vbCrLf & """" & pPath & """" & vbCrLf & vbCrLf & "kann nicht geöffnet werden. Sie ist entweder beschädigt oder nicht mehr " & _
                                             "vorhanden oder es muß ein geeignetes Leseprogramm installiert werden!"

                QuavitoMsgBox.ShowError(Me, "Anzeigefehler", pExplication, "", Nothing, ucQuavitoMsg.SymbolMode.[Error])

            End Try
        End If
    End Sub

#End Region


End Class
