' Shows the installed program version beside the remote one, checks for updates when initialized,
' and lets the user either download a newer build or read the version history. QuavitoInitControl
' must run first: it stores the gateway access and network settings, and FindUpdVers then builds
' the QuavitoUpdCheck from those settings and sets up the buttons, progress bar and notes text.
' Release notes pass through AnalizeAndWriteUptInfos, which cuts them off at version headers.
' Progress and action events from the checker are passed on as this control's own events, and
' CloseMe or CancelMe tell the host to remove the control.
Option Strict On
Option Explicit On

Imports System.Drawing
Imports System.Windows.Forms

Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports Weltenor.Server
Imports Weltenor.Common.DataAcc.DataTransportClasses

Public Class UcUpdate
    Private _GtwAcc As QuavitoGateWayAccess

    Public Event CloseMe(ByVal sender As Object, ByVal e As EventArgs)
    Public Event CancelMe(ByVal sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoMainSelectEventArgs)
    Public Event QuavitoGtwAccAction As Weltenor.Server.Clients.QuavitoGatewayAccessActionEventHandler

    Private _FirstCall As Boolean = True
    Private _NwSets As NwSettings = Nothing
    Private _FzgAktCol As New ShiftTripMovement.QuavitoVehicleActivityDataList
    Private _DrawIntern As Boolean = False
    Private _NewerVersion As Boolean = False


    Public Sub New()
        InitializeComponent()
        MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
    End Sub
    ''' <summary>
    ''' The setter ignores the assigned value and always reapplies the theme background, so a host
    ''' cannot recolor the control.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground
        End Set
    End Property

    ''' <summary>
    ''' FindUpdVers catches its own exceptions, so a failed update check still returns True; False
    ''' comes only from an error outside that call, such as setting the local version label.
    ''' </summary>
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess, ByVal NwSets As NwSettings) As Boolean
        Try
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            _NwSets = NwSets
            lblVersLoc.Text = My.Application.Info.Version.ToString(4)
            FindUpdVers()

        Catch ex As Exception
            QuavitoInitControl = False
        Finally

        End Try
    End Function

    Private Sub me_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try

            ' The rectangle is inset by one pixel on each side so the 2-pixel pen stroke stays
            ' inside the client area.
            Dim Rect As Rectangle = Me.ClientRectangle
            Rect.X += 1
            Rect.Y += 1
            Rect.Height -= 2
            Rect.Width -= 2
            Using BorderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, Rect)
            End Using

        Catch ex As Exception
            'Ganz leise Fehler machen

        Finally
            _DrawIntern = False
        End Try
    End Sub

    ''' <summary>
    ''' The checker is created once and kept, so btnDwn_Click later works with the same instance
    ''' whose UpdateNews and download state were filled by the check.
    ''' </summary>
    Private WithEvents _UpdtMgr As QuavitoUpdCheck
    Private Function FindUpdVers() As Boolean
        Try
            If _UpdtMgr Is Nothing Then
                _UpdtMgr = New QuavitoUpdCheck(_NwSets)
            End If

            With _UpdtMgr
                ' The stop button stays hidden until the outcome is known. If CheckForUpdates
                ' returns False, none of the labels or buttons below are changed.
                btnStop.Visible = False
                If .CheckForUpdates(0) = True Then
                    lblVersRem.Text = .UpdateType.VersStr
                    If .CanUpdate = True Then
                        btnStop.Text = "Nicht downloaden"
                        lblPrgr.Visible = True
                        PrgrBar.Visible = True
                        btnDwn.Visible = True
                        _NewerVersion = True
                        ' For a mandatory update the user gets no stop button, only the download
                        ' button. The modal dialog blocks until it is closed.
                        If .UpdateIsMandatory Then
                            btnStop.Visible = False

                            Dim MsgFrm As New frmMsg
                            With MsgFrm
                                .quavitoLblTitle.Text = "Zwingendes Programm-Update gefunden!"
                                .Text = "Um weiterhin auf die Daten im Weltenor-System zugreifen zu können ist es" & ControlChars.NewLine & _
                                        ControlChars.NewLine & _
                                        "    ZWINGEND ERFORDERLICH" & ControlChars.NewLine & _
                                        ControlChars.NewLine & _
                                        "das gefundene Update zu installieren." & ControlChars.NewLine & _
                                        ControlChars.NewLine & _
                                        "Bitte laden Sie das Programm herunter. Das Update erfolgt automatisch und der Weltenor-Client startet neu." & ControlChars.NewLine & _
                                        ControlChars.NewLine & _
                                        "Diese Programmversion wird ganz oder teilweise nicht mehr fehlerfrei auf das Weltenor-Servernetzwerk zugreifen können!"
                                .ShowInTaskbar = False
                                .StartPosition = FormStartPosition.CenterParent
                                .ShowDialog(Me)
                            End With

                        Else
                            btnStop.Visible = True
                        End If
                        AnalizeAndWriteUptInfos(.UpdateNews, DisplayMode.OnlyNewer)
                    Else
                        btnStop.Visible = True
                        btnStop.Text = "Schliessen"
                        lblPrgr.Visible = False
                        PrgrBar.Visible = False
                        ' The history button appears only when notes exist. Setting _NewerVersion
                        ' to False makes btnDwn show the history instead of downloading.
                        btnDwn.Visible = Not String.IsNullOrEmpty(.UpdateNews)
                        _NewerVersion = False
                        btnDwn.Text = "Versionshistorie anzeigen"
                        Dim tmpSttus As String = ControlChars.NewLine & _
                                                 ControlChars.NewLine & _
                                                 "       Es wurden keine neueren Versionen gefunden"
                        AnalizeAndWriteUptInfos(tmpSttus, DisplayMode.OnlyNewer)
                    End If

                End If
            End With

        Catch ex As Exception
            ' Clears the restart flag so a failed check can never leave a pending
            ' update-and-restart request.
            _NwSets.UpdateAndRestart = False
        Finally
            Try

            Catch ex As Exception

            End Try
        End Try
    End Function

    Private Sub AnalizeAndWriteUptInfos(ByVal Infos As String, ByVal DisplMode As DisplayMode)
        Dim SpltInfo As New System.IO.StringReader(Infos), TmpLin As String = Nothing
        Dim SB As New System.Text.StringBuilder
        Do
            TmpLin = SpltInfo.ReadLine
            If TmpLin IsNot Nothing Then
                If TmpLin.StartsWith("@@") Then
                    Select Case DisplMode
                        ' AllData never stops, so every non-header line is kept.
                        Case DisplayMode.AllData : Exit Select
                        Case DisplayMode.OnlyNewer
                            Try
                                ' Substring(2) removes the "@@" marker. A header that does not
                                ' parse as a Version is skipped silently and reading continues.
                                Dim ThisVers As New Version(TmpLin.Substring(2, TmpLin.Length - 2))
                                ' Stops at the first section for the installed version or older,
                                ' so newer sections must come before older ones in the notes.
                                If ThisVers.CompareTo(My.Application.Info.Version) <= 0 Then
                                    Exit Do
                                End If
                            Catch ex As Exception

                            End Try
                        Case DisplayMode.ThisAndNewer
                            Try
                                Dim ThisVers As New Version(TmpLin.Substring(2, TmpLin.Length - 2))
                                ' The strict comparison keeps the section for the installed
                                ' version itself and stops only at older ones.
                                If ThisVers.CompareTo(My.Application.Info.Version) < 0 Then
                                    Exit Do
                                End If
                            Catch ex As Exception

                            End Try


                    End Select
                Else
                    SB.AppendLine(TmpLin)
                End If

            End If
        Loop Until TmpLin Is Nothing

        updInfo.Text = SB.ToString
    End Sub

    Private Sub btnDwn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDwn.Click
        If _UpdtMgr IsNot Nothing Then

            If _NewerVersion = True Then
                ' The UpdateAndRestart flag tells the host what to do once it handles CloseMe.
                _UpdtMgr.DownloadUpdate()
                _NwSets.UpdateAndRestart = True
                RaiseEvent CloseMe(Me, New EventArgs)
            Else
                AnalizeAndWriteUptInfos(_UpdtMgr.UpdateNews, DisplayMode.ThisAndNewer)
                ' An empty action string is raised after the history is shown.
                RaiseEvent QuavitoGtwAccAction(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(""))
            End If
        End If
    End Sub

    Private Sub _UpdtMgr_QuavitoUpdateAction(ByVal Sender As Object, ByVal e As Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg) Handles _UpdtMgr.QuavitoUpdateAction
        RaiseEvent QuavitoGtwAccAction(Me, New Weltenor.Server.Clients.QuavitoGatewayAccessActionEventArg(e.Action))
    End Sub

    Private Sub _UpdtMgr_QuavitoUpdateProgress(ByVal Sender As Object, ByRef e As Weltenor.Server.Clients.QuavitoGatewayAccessProgressEventArgs) Handles _UpdtMgr.QuavitoUpdateProgress
        With e
            ' The bar only ever moves forward, so late or repeated lower values are ignored. Its
            ' maximum is taken from StartValue on each accepted update.
            If .CurrentValue > PrgrBar.CurrentValue Then
                PrgrBar.MinimunValue = 0
                PrgrBar.MaximumValue = .StartValue
                PrgrBar.CurrentValue = .CurrentValue
                PrgrBar.Update()
            End If
        End With
    End Sub
    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        ' Cancelling always passes selection 0 to the host.
        RaiseEvent CancelMe(Me, New Weltenor.Common.Gui.QuavitoMainSelectEventArgs(0))
    End Sub

    Private Enum DisplayMode As Integer
        OnlyNewer = 0
        ThisAndNewer = 1
        AllData = 2
    End Enum

End Class
