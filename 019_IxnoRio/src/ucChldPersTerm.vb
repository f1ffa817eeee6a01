' Shows and saves one person's deadline dates through a gateway object. QuavitoInitCtrl must run
' first: it stores the gateway and person ID, gives six child controls default rows, then loads
' the stored rows and lets FillData put each one into the child that matches its TermIDX. The save
' button handler reads the rows back from every ucChildTermin child, sets the stored person ID on
' each and passes the set to the gateway. Only QuavitoInitCtrl sets the gateway and the person ID.
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.Gui

Public Class ucChldPersTerm
    ''' <summary>
    ''' Used for both loading and saving. QuavitoInitCtrl sets it, so the save handler relies on
    ''' that call having run first.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    Private _FirstCall As Boolean = True

    ''' <summary>
    ''' Person whose deadlines are loaded. On save it is written into each row's PersID, replacing
    ''' the 0 of the default rows.
    ''' </summary>
    Private _PersID As Integer


    Private _DrawIntern As Boolean = False

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' Returns False when an exception is thrown or the stored dates cannot be loaded. When nothing is stored, it still returns
    ''' True and the default rows stay shown.
    ''' </summary>
    Friend Function QuavitoInitCtrl(ByVal GtwAcc As QuavitoGateWayAccess, _
                                               ByVal PersID As Integer) As Boolean

        Try
            QuavitoInitCtrl = True

            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            _PersID = PersID

            Dim RS As KsDataRowSet = Nothing

            ' Each child gets a default row first, so slots with no stored entry still show a
            ' labelled row. FillData later replaces only the slots that have a stored row.
            chldFrei1.SetValue(GetNewInitData(100))
            chldFrei2.SetValue(GetNewInitData(101))
            chldFrei3.SetValue(GetNewInitData(102))
            chldFS.SetValue(GetNewInitData(1))
            chldPSchein.SetValue(GetNewInitData(2))
            chldFunk.SetValue(GetNewInitData(3))


            ' GetTermData also returns True when the gateway has no result, and RS is then
            ' Nothing. After a failed load saving stays off, so the defaults shown cannot
            ' overwrite the stored dates.
            btnSave.Enabled = False
            If GetTermData(RS) = True Then

                FillData(RS)
                btnSave.Enabled = True

            Else
                QuavitoInitCtrl = False
            End If

        Catch ex As Exception
            QuavitoInitCtrl = False
        End Try


    End Function

    ''' <summary>
    ''' Builds the default row for one slot. ID, PersID and FzgID are 0, and all three dates are 1
    ''' January 2100. TermIDX 1 to 3 get fixed labels and ToEdit False. 100 to 102 get numbered free
    ''' labels and ToEdit True. Any other TypID gets neither a Bez nor a ToEdit field.
    ''' </summary>
    Private Function GetNewInitData(ByVal TypID As Integer) As KsDataRow

        Try
            GetNewInitData = Nothing
            Dim Row As New KsDataRow
            With Row
                .AddField("ID", 0)
                .AddField("PersID", 0)
                .AddField("FzgID", 0)
                .AddField("ZielBez", "")
                .AddField("TermIDX", TypID)
                .AddField("Ablauf", New DateTime(2100, 1, 1))
                .AddField("WarnGelb", New DateTime(2100, 1, 1))
                .AddField("WarnRot", New DateTime(2100, 1, 1))

                Select Case TypID
                    Case 1
                        .AddField("Bez", "Führerscheinablauf")
                        .AddField("ToEdit", False)
                    Case 2
                        .AddField("Bez", "P-Schein Ablauf")
                        .AddField("ToEdit", False)
                    Case 3
                        .AddField("Bez", "Funkschein-Ablauf")
                        .AddField("ToEdit", False)
                    Case 100
                        .AddField("Bez", "Freier Termin 1")
                        .AddField("ToEdit", True)
                    Case 101
                        .AddField("Bez", "Freier Termin 2")
                        .AddField("ToEdit", True)
                    Case 102
                        .AddField("Bez", "Freier Termin 3")
                        .AddField("ToEdit", True)
                End Select
            End With
            Return Row
        Catch ex As Exception
            GetNewInitData = Nothing
        End Try

    End Function


    Private Sub btnSave_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnSave.QuavitoCtrlEvent
        Try
            Dim RS As New KsDataRowSet
            Dim row As KsDataRow = Nothing

            ' Only direct children of this control are visited. A child whose GetValue returns
            ' False adds no row, so RS may be sent empty.
            For Each ctrl As Control In Me.Controls
                If TypeOf ctrl Is ucChildTermin Then
                    With DirectCast(ctrl, ucChildTermin)
                        If .GetValue(row) Then
                            ' Default rows carry PersID 0, so the person is set here before the
                            ' set is sent.
                            row.Field("PersID").Value = _PersID
                            RS.AddRow(row)
                        End If
                    End With
                End If
            Next

            ' When SetPersTermin returns False, no message is shown. Only an exception reaches the
            ' error box.
            If (_GtwAcc.SetPersTermin(RS)) Then
                QuavitoMsgBox.ShowHint(Me, "Termine gespeichert", "Verarbeitung erfolgreich", ucQuavitoMsg.SymbolMode.Info)

            End If

        Catch ex As Exception
            QuavitoMsgBox.ShowError(Me, "Fehler bei der Datenspeicherung", "Die Termine konnten nicht gespeichert werden.", "ucChldPersTerm.btnSave", ex, ucQuavitoMsg.SymbolMode.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Has three outcomes. A successful call with a result returns True and the row set. A
    ''' successful call without a result returns True and Nothing. A failed call or an exception
    ''' returns False.
    ''' </summary>
    Private Function GetTermData(ByRef RS As KsDataRowSet) As Boolean
        Try
            GetTermData = True
            With _GtwAcc
                If .GetPersTermin(_PersID) Then
                    If .HasResult Then
                        ' The cast throws if Result is not a KsDataRowSet, and the Catch turns
                        ' that into False.
                        RS = DirectCast(.Result, KsDataRowSet)
                    Else
                        RS = Nothing
                    End If
                Else
                    RS = Nothing
                    GetTermData = False
                End If
            End With

        Catch ex As Exception
            GetTermData = False
        End Try

    End Function

    Private Sub FillData(ByVal RS As KsDataRowSet)
        Try


            ' Rows are indexed from 1 to RowCount. For example, a stored row with TermIDX 101
            ' replaces the default in chldFrei2, and a TermIDX outside the six cases is skipped.
            ' When RS is Nothing, reading RowCount throws and the empty Catch leaves all defaults
            ' shown.
            For idx As Integer = 1 To RS.RowCount
                With RS.Row(idx)
                    Select Case .Field("TermIDX").GetInt32
                        Case 1
                            chldFS.SetValue(RS.Row(idx))
                        Case 2
                            chldPSchein.SetValue(RS.Row(idx))
                        Case 3
                            chldFunk.SetValue(RS.Row(idx))
                        Case 100
                            chldFrei1.SetValue(RS.Row(idx))
                        Case 101
                            chldFrei2.SetValue(RS.Row(idx))
                        Case 102
                            chldFrei3.SetValue(RS.Row(idx))
                    End Select
                End With
            Next

        Catch ex As Exception

        End Try

    End Sub

End Class
