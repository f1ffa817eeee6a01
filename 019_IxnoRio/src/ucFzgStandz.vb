' Provides a bordered panel for creating, changing or withdrawing a vehicle's work break: a start
' and end date tied to one vehicle. TmxInitControl must run first to attach the gateway, then
' SetData loads an existing row or builds a new one into _Row and fills the date boxes. The OK
' handler validates the dates against today, a minimum length and the vehicle's operating period,
' copies them into _Row and writes it through the gateway. The delete handler writes the same row
' with Done set to True. Either handler raises TmxDataWritten only when the gateway reports
' success.
#Region " ucFzgStandz - Imports "

Imports Microsoft.VisualBasic

Imports System
Imports System.Drawing
Imports System.Windows.Forms

Imports Weltenor.Common.DataClient01
Imports Weltenor.Common.Gui
Imports Weltenor.Gui.ccGuiGateWay
Imports ObleZa.Common.Server.Data
Imports Weltenor.Common.Log

#End Region

Public Class ucFzgStandz
    ''' <summary>
    ''' Set by TmxInitControl. The OK handler uses it for the vehicle lookup and both handlers use
    ''' it for the write, so the buttons do nothing useful before initialisation.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    '**************************************************************************************************************************************************************************************************************************************************
    '**************************************************************************************************************************************************************************************************************************************************

#Region " ucFzgStandz - Cls-Variables "

    Private _FirstCall As Boolean = True

    Private _DrawIntern As Boolean = False

    ''' <summary>
    ''' Holds the row being edited. SetData replaces it, and the button handlers read it and change
    ''' its fields before writing it back.
    ''' </summary>
    Private _Row As KsDataRow = Nothing
#End Region

#Region " ucFzgStandz - Events "

    ''' <summary>
    ''' Raised only after SetFzgWorkBreak returns True, from either the OK or the delete button.
    ''' </summary>
    Friend Event TmxDataWritten As EventHandler

#End Region

    '**************************************************************************************************************************************************************************************************************************************************
    '**************************************************************************************************************************************************************************************************************************************************

#Region " ucFzgStandz - Begin ---> Shared Functions "


    '**************************************************************************************************************************************************************************************************************************************
    Friend Function TmxInitControl(ByVal GtwAcc As TmxGateWayAccess) As Boolean
        ' Returns False only when an assignment throws, for example when GtwAcc is Nothing and
        ' setting OwnerControl fails.
        Try
            TmxInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            tmxTxtDteVon.WorkYear = 0 : tmxTxtDteBis.WorkYear = 0 ' breaks are planned into the next year too

        Catch ex As Exception
            TmxInitControl = False
        End Try
    End Function

#End Region

    '**************************************************************************************************************************************************************************************************************************************************
    '**************************************************************************************************************************************************************************************************************************************************

#Region " ucFz01Obj05NwFzg - Begin ---> Event subs "

    '**************************************************************************************************************************************************************************************************************************************
    Private Sub me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try

            ' Insets the rectangle by one pixel on each side so the 2-pixel pen, which is centred
            ' on the edge, stays inside the client area. A 100x50 client gives (1,1,98,48).
            Dim xRct As Rectangle = Me.ClientRectangle
            xRct.X += 1
            xRct.Y += 1
            xRct.Height -= 2
            xRct.Width -= 2
            Using pn As New Pen(tmxGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(pn, xRct)
            End Using

        Catch ex As Exception

        Finally
            _DrawIntern = False
        End Try
    End Sub

#End Region
    Friend Sub SetData(xRow As KsDataRow, FzgID As Int32, TimID As Int32)
        Try
            ' Re-enabled first because the branch for a stored row disables it, and a reused
            ' control would otherwise keep the start date locked for a new row.
            tmxTxtDteVon.Enabled = True

            'Check Row
            '---------
            If xRow Is Nothing Then
                ' A new row has ID -1, so the delete button is hidden and the OK handler applies
                ' the no-past-date rule to it.
                _Row = MakeNewRow(FzgID, TimID)
                btnDel.Visible = False

                'Write Button-Caption
                '--------------------
                btnOK.Text = "Neu anlegen"

                'Put the Dates
                '-------------
                tmxTxtDteVon.Value = Now.Date
                ' The 5-day default is exactly the minimum length the OK handler accepts.
                tmxTxtDteBis.Value = Now.Date.AddDays(5)

                'Set the Focus!!
                '---------------
                tmxTxtDteBis.Focus()
            Else
                _Row = xRow
                'Check ID
                '--------
                If _Row.Field("ID").GetInt32 > 0 Then
                    btnDel.Visible = True

                    'Put the Dates
                    '-------------
                    btnOK.Text = "Übernehmen"

                    tmxTxtDteVon.Value = _Row.Field("Start").GetDateTime.Date
                    ' For a stored break only the end date can be changed.
                    tmxTxtDteVon.Enabled = False

                    tmxTxtDteBis.Value = _Row.Field("Ende").GetDateTime.Date

                    tmxTxtDteBis.Focus()
                Else
                    btnDel.Visible = False

                    'Write Button-Caption
                    '--------------------
                    btnOK.Text = "Neu anlegen"

                    'Put the Dates
                    '-------------
                    tmxTxtDteVon.Value = Now.Date
                    tmxTxtDteBis.Value = Now.Date.AddDays(5)

                    'Set the Focus!!
                    '---------------
                    tmxTxtDteBis.Focus()

                End If
            End If


        Catch ex As Exception

        End Try
    End Sub
    Private Function MakeNewRow(FzgID As Int32, TimID As Int32) As KsDataRow
        Dim xRow As KsDataRow

        Try
            xRow = New KsDataRow()
            With xRow
                ' ID -1 marks the row as not yet stored. Both SetData and the handlers tell new
                ' rows from stored ones by the sign of this field.
                .AddField("ID", -1L)
                .AddField("CltID", -1)
                .AddField("FzgID", FzgID)
                .AddField("TimID", TimID)
                .AddField("UsrID", -1)
                .AddField("Start", Now.Date)
                ' The end date is a placeholder here. The OK handler replaces it with the end date
                ' box value before writing.
                .AddField("Ende", New Date(2100, 1, 1))
                .AddField("Done", False)
            End With

            Return xRow

        Catch ex As Exception
            ' A failed build leaves _Row as Nothing, so both button handlers do nothing.
            Return Nothing
        End Try
    End Function

    Private Sub btnOK_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles btnOK.QuavitoCtrlEvent
        Try
            If _Row IsNot Nothing Then
                ' Only unsaved rows (ID below 1) are checked, so a stored break may keep a start
                ' date in the past.
                If _Row.Field("ID").GetInt64 < 1 And tmxTxtDteVon.Value.Date < Now.Date Then
                    TmxMsgBox.ShowHint(Me.Parent, "Es ist kein Datum in der Vergangenheit zulässig!", "Eingabefehler", ucTmxMsg.SymbolMode.Warning)
                    tmxTxtDteVon.Focus()
                    Exit Sub
                End If

                ' Counts whole days between the two dates. A start on the 1st and an end on the
                ' 5th gives 4 days and is rejected; an end on the 6th gives 5 and passes.
                If tmxTxtDteBis.Value.Date.Subtract(tmxTxtDteVon.Value.Date).TotalDays < 5 Then
                    TmxMsgBox.ShowHint(Me.Parent, "Betriebspausen unter 5 Tagen Länge brauchen (und können) nicht eingegeben werden.", "Eingabefehler", ucTmxMsg.SymbolMode.Warning)
                    tmxTxtDteBis.Focus()
                    Exit Sub
                End If


                'get the Plates and check it
                '---------------------------
                Dim xLicPlt As Int32 = _Row.Field("FzgID").GetInt32
                Dim xFzgRoad As FzgListItem = Nothing

                'Get the road and other Values
                'This schould be done before the Read-Onyl Values where set!!	
                '-------------------------------------------------------------
                Try
                    ' A lookup exception is swallowed and leaves xFzgRoad as Nothing.
                    xFzgRoad = _GtwAcc.ListOfVehicle2.FindFzgByID(xLicPlt)
                Catch ex As Exception

                End Try

                ' When no vehicle is found, nothing is written and no message is shown.
                If xFzgRoad IsNot Nothing Then
                    'Check 
                    '-----
                    If tmxTxtDteVon.Value < xFzgRoad.FzgVon Or tmxTxtDteVon.Value > xFzgRoad.FzgBis Then
                        Dim msg As String = "Das Startdatum der Betriebspause liegt außerhalb des Betriebszeitraumes des Fahrzeuges" + vbCrLf + vbCrLf +
                                                        "Geben Sie einen Wert zwischen " + xFzgRoad.FzgVon.ToString("dd/MM/yyy") + " und " + xFzgRoad.FzgBis.ToString("dd/MM/yyy") + " ein."
                        TmxMsgBox.ShowHint(Me.Parent, msg, "Eingabefehler", ucTmxMsg.SymbolMode.Warning)
                        tmxTxtDteVon.Focus()
                        Exit Sub
                    End If
                    ' The end date goes through the same inclusive range test against the
                    ' vehicle's period.
                    If tmxTxtDteBis.Value < xFzgRoad.FzgVon Or tmxTxtDteBis.Value > xFzgRoad.FzgBis Then
                        Dim msg As String = "Das Enddatum der Betriebspause liegt außerhalb des Betriebszeitraumes des Fahrzeuges" + vbCrLf + vbCrLf +
                                                        "Geben Sie einen Wert zwischen " + xFzgRoad.FzgVon.ToString("dd/MM/yyy") + " und " + xFzgRoad.FzgBis.ToString("dd/MM/yyy") + " ein."
                        TmxMsgBox.ShowHint(Me.Parent, msg, "Eingabefehler", ucTmxMsg.SymbolMode.Warning)
                        tmxTxtDteBis.Focus()
                        Exit Sub
                    End If

                    'Where ready -> Write Data to Dc
                    '-------------------------------
                    _Row.Field("FzgID").Value = xFzgRoad.ID
                    _Row.Field("TimID").Value = xFzgRoad.TimID

                    ' The full box values are stored, not the .Date parts used in the earlier
                    ' checks.
                    _Row.Field("Start").Value = tmxTxtDteVon.Value
                    _Row.Field("Ende").Value = tmxTxtDteBis.Value
                    ' False keeps the break active. The delete handler writes the same row with
                    ' True instead of removing it.
                    _Row.Field("Done").Value = False

                    ' ''------------------------------------------------------------------------------------------
                    Dim xResult As Boolean = _GtwAcc.SetFzgWorkBreak(_Row)
                    ' ''------------------------------------------------------------------------------------------

                    If xResult Then
                        ' On a False result the control stays as it is and shows no message.
                        RaiseEvent TmxDataWritten(Me, New EventArgs)
                    End If
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Withdrawing a break is the same gateway write as saving, with Done set to True.
    ''' </summary>
    Private Sub btnDel_TmxCtrlEvent(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles btnDel.QuavitoCtrlEvent
        Try
            If _Row IsNot Nothing Then
                ' Only stored breaks (positive ID) can be withdrawn, which matches SetData hiding
                ' the button for new rows.
                If _Row.Field("ID").GetInt64 > 0 Then
                    _Row.Field("Done").Value = True

                    ' ''------------------------------------------------------------------------------------------
                    Dim xResult As Boolean = _GtwAcc.SetFzgWorkBreak(_Row)
                    ' ''------------------------------------------------------------------------------------------

                    If xResult Then
                        RaiseEvent TmxDataWritten(Me, New EventArgs)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
