' Dialog for repairing one shift. Assigning QuavitoShift, or showing the form, loads that shift's
' repair row from the gateway into the ShftRep control, and OK is enabled only when AddSeqNr and
' AddRdID are both at least 1. OK checks the repair right and asks for a yes/no confirmation. It
' then reads the entered data back from ShftRep, sends it through the gateway and, on success,
' raises QuavitoShiftStateChanged. The previous and next buttons hand navigation to event
' subscribers, which report the new row and button states through ShiftNavEventArgs.
' QuavitoInitControl must be called first, because every data step goes through _GtwAcc.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports System.Drawing
Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.ShiftTripMovement
Imports ObleZa.Common.Server.Data

Public Class frmShiftRepair
    ''' <summary>
    ''' Set by QuavitoInitControl; while it is Nothing, loading silently does nothing and OK reports
    ''' the resulting exception as a save error.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess

    Private _FirstCall As Boolean = True
    Private _DrawIntern As Boolean = False               'REMARK: Flag-Zustand, ob after_internal Drawing gerade läuft
    ''' <summary>
    ''' Last row received, either from GetShiftToRepair or from a navigation handler.
    ''' </summary>
    Private _RowData As KsDataRow = Nothing

#Region "Variablen für die Schnittstelle zur BusinessLogik"

    Private _Shift As QuavitoShiftItem

#End Region

#Region "Properties für die Schnittstelle zur BusinessLogik"

    ''' <summary>
    ''' Returns False only if the assignments throw, for example when GtwAcc is Nothing and
    ''' OwnerControl cannot be set; _GtwAcc is then already Nothing.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

#End Region

#Region "Grundfunktionalitäten des Controls"
    Friend Event QuavitoNavNext As ShiftNavEventHandler
    Friend Event QuavitoNavPrev As ShiftNavEventHandler
    Friend Event QuavitoShiftStateChanged(ByVal Sender As Object, ByVal e As EventArgs)


#Region "Property's"

    Friend Property QuavitoShift() As QuavitoShiftItem
        Get
            Return _Shift
        End Get
        Set(ByVal Value As QuavitoShiftItem)
            ' A new non-null shift reloads the repair data. A shift that Equals the current one
            ' keeps the loaded data. Nothing only clears the field, without reloading or clearing
            ' the display.
            If Value IsNot Nothing Then
                If Not Value.Equals(_Shift) Then
                    _Shift = Value
                    Call LoadRepData()
                End If
            Else
                _Shift = Value
            End If
        End Set
    End Property

#End Region

#Region "Zeichnen des Ctrl's"

    Private Sub me_Paint(ByVal sender As Object, _
                         ByVal e As System.Windows.Forms.PaintEventArgs) _
                         Handles Me.Paint
        Try
            'INFO: Rahmen hinzufügen
            Dim Rect As Rectangle = Me.ClientRectangle
            ' Insets by one pixel on each side: a 200x100 client area gives a rectangle at (1,1)
            ' sized 198x98 for the 2-pixel pen.
            Rect.X += 1
            Rect.Y += 1
            Rect.Height -= 2
            Rect.Width -= 2
            Using BorderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, Rect)
            End Using
        Catch ex As Exception
            'REMARK:Exception schlucken
        Finally
            _DrawIntern = False
        End Try
    End Sub

#End Region

#Region "Events die vom Control direkt selber gefeuert werden"

#Region "Buttonevents"

    Private Sub quavitoBtnNext_QuavitoCtrlEvent(ByVal Sender As Object, _
                                          ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) _
                                          Handles quavitoBtnNext.QuavitoCtrlEvent
        Dim NavArgs As New ShiftNavEventArgs
        RaiseEvent QuavitoNavNext(Me, NavArgs)
        ' Only a non-null row replaces _RowData, but both button states are always taken from the
        ' args, so subscribers must set NextEnabled and PrevEnabled on every call.
        If NavArgs.RowData IsNot Nothing Then
            _RowData = NavArgs.RowData
        End If
        Me.quavitoBtnNext.Enabled = NavArgs.NextEnabled
        Me.quavitoBtnPrev.Enabled = NavArgs.PrevEnabled
    End Sub
    Private Sub quavitoBtnPrev_QuavitoCtrlEvent(ByVal Sender As Object, _
                                         ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) _
                                         Handles quavitoBtnPrev.QuavitoCtrlEvent
        Dim NavArgs As New ShiftNavEventArgs
        ' Same contract as the next button, raised through QuavitoNavPrev.
        RaiseEvent QuavitoNavPrev(Me, NavArgs)
        If NavArgs.RowData IsNot Nothing Then
            _RowData = NavArgs.RowData
        End If
        Me.quavitoBtnNext.Enabled = NavArgs.NextEnabled
        Me.quavitoBtnPrev.Enabled = NavArgs.PrevEnabled
    End Sub

    Private Sub quavitoBtnClose_QuavitoCtrlEvent(ByVal Sender As Object, _
                                        ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) _
                                        Handles quavitoBtnClose.QuavitoCtrlEvent
        'INFO: Ctrl's 'verwaltet' die Oberfläche in der frmShiftEdit-Fassung komplett, Oberflächen - ctrl's müssen keine Events über derartigen Controlbedienungen an die Oberfläche weitergeben
        Me.Close()
    End Sub

#End Region

#End Region

#Region "Events vom Control für die Oberfläche"

    Private Sub frmShiftRepair_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Reloads on every show, so changes made since the last visit are fetched even though the
        ' property setter skips an unchanged shift.
        If Me.Visible Then
            Call LoadRepData()
        End If
    End Sub

#End Region

#Region "Control - Funktionalitäten (Programm technischer Ablauf )"

    Private Sub LoadRepData()
        Dim iTxt As String
        Try
            ' OK is re-enabled only on the complete-data path below, so a failed, empty or
            ' incomplete load leaves the repair blocked.
            Me.quavitoBtnOk.Enabled = False
            ' _Shift is cast to QuavitoDbAccBase for its ID. If _Shift or the gateway is Nothing,
            ' the exception is swallowed and no data is loaded.
            If _GtwAcc.GetShiftToRepair(CType(_Shift, QuavitoDbAccBase).IDint32) Then
                If _GtwAcc.HasResult Then
                    _RowData = CType(_GtwAcc.Result, KsDataRow)
                    Me.ShftRep.QuavitoSetData(_RowData)
                    ' Or evaluates both fields. If either is below 1, for example AddSeqNr 0 with
                    ' AddRdID 5, the row is still shown in ShftRep, but the user is warned and OK
                    ' stays disabled.
                    If _RowData.Field("AddSeqNr").GetInt64 < 1 Or _
                       _RowData.Field("AddRdID").GetInt32 < 1 Then
                        iTxt = "Zu dieser Schicht liegen leider keine Anschlußdaten vor." & _
                               vbCrLf & "Daher kann diese Schicht nicht auf diesem Wege repariert werden." & _
                               vbCrLf & vbCrLf & "Bei Fragen hierzu wenden Sie sich bitte an unsere Mitarbeiter."
                        QuavitoMsgBox.ShowHint(Me, _
                                           iTxt, _
                                           "Fehlende Daten zur Reparatur", _
                                           Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Warning)
                    Else
                        Me.quavitoBtnOk.Enabled = True
                    End If
                End If
            End If
        Catch ex As Exception
            'REMARK: Exception schlucken
        End Try
    End Sub

    Private Sub quavitoBtnOk_QuavitoCtrlEvent(ByVal Sender As Object, _
                                         ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) _
                                         Handles quavitoBtnOk.QuavitoCtrlEvent
        Dim Data As QuavitoShiftRepairItem
        Dim res As MsgBoxResult
        Dim iTxt As String
        Try
            'Rechte prüfen
            If Not _GtwAcc.HandleRight("FtClt\1.0\Shift\Repair") Then Exit Sub
            iTxt = "ACHTUNG:" & vbCrLf & _
                  vbCrLf & _
                  "Sind alle Ihre Angaben zur Schichtreparatur korrekt?" & vbCrLf & _
                  "Ein nachträgliches Ändern ist NICHT mehr möglich!" & vbCrLf & _
                  "Vergewissern Sie sich ggf. noch einmal von der Richtigkeit Ihrer Eingaben" & vbCrLf & vbCrLf & _
                  "Möchten Sie die Daten jetzt speichern?"
            res = QuavitoMsgBox.ShowYesNo(Me, iTxt, "SCHICHTREPARATUR - WICHTIGE NACHFRAGE!", Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Question)
            ' Any answer other than Yes cancels the save.
            If res <> MsgBoxResult.Yes Then
                Exit Sub
            End If
            ' Repaints the form after the confirmation box closes, before the save runs.
            Me.Refresh()
            Data = Nothing
            'Daten holen
            If Me.ShftRep.QuavitoGetRepairData(Data) Then
                If _GtwAcc.SetShiftRepairData(Data) Then
                    QuavitoMsgBox.ShowHint(Me, _
                                       "Die Schichtreparatur wurde durchgeführt", _
                                       "Schichtreparatur - Bestätigung", _
                                       Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.OK)
                    ' Raised only after a successful save, so the owner can refresh its shift
                    ' state.
                    RaiseEvent QuavitoShiftStateChanged(Me, New System.EventArgs)
                End If
            End If
        Catch ex As Exception
            ' Unlike LoadRepData, this shows any exception to the user with its message, including
            ' one caused by a missing gateway.
            QuavitoMsgBox.ShowHint(Me, _
                               "Die Schichtreparatur konnte nicht gespeichert werden." & vbCrLf & ex.Message, _
                               "Schichtreparatur - Fehler", _
                               Weltenor.Common.Gui.ucQuavitoMsg.SymbolMode.Warning)
        End Try
    End Sub
#End Region

#End Region

End Class
