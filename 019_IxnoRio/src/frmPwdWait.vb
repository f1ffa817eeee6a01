' Waits until the initial server accepts a given password: when first shown, the form repeatedly
' opens a fresh connection, logs in with the stored user name and company plus the new password,
' and sends a "GetOK" command. QuavitoDataConn, QuavitoNwSets and NewPwd must be set before
' showing, since the loop reads user data and the server address from them. The bar counts elapsed
' seconds, and DialogResult becomes OK on success or No on timeout or cancel.
Imports System.Threading
Imports Weltenor.Server.Clients
Imports Weltenor.Common.DbAccess
Imports Weltenor.Common.FktHdl
Imports Weltenor.Common

Public Class frmPwdWait
#Region "   *** Priv. VAR ***"
    Dim _DrawIntern As Boolean = False
    Dim _DataConn As QuavitoDbSvrConn = Nothing

    Dim _NwSets As NwSettings = Nothing
    Dim _NewPwd As String = String.Empty

    ''' <summary>
    ''' Also the progress bar maximum, so one bar step is one second of elapsed time.
    ''' </summary>
    Dim _TryTimeSec As Integer = 120 'Maximale Wartezeit
    ''' <summary>
    ''' Measured from when the failed attempt's connection is dropped, not from the start of the
    ''' attempt.
    ''' </summary>
    Dim _TryWaitTimeSec As Integer = 5 'Pause bei Fehlschlag
    ''' <summary>
    ''' Read in both the pause loop and the main loop; when set, the wait ends with DialogResult.No.
    ''' </summary>
    Dim _Cancel As Boolean = False

    Dim _firstCall As Boolean = True
#End Region

#Region "Me Events"
    ''' <summary>
    ''' The one-pixel inset keeps the 2-pixel border inside the client area: a 300x100 client gives
    ''' a 298x98 rectangle at (1,1).
    ''' </summary>
    Private Sub me_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            Me.BackColor = Gui.quavitoGuiColors.CtrlWindowBackground

            prgBar.BackColor = Gui.quavitoGuiColors.CtrlWindowBackground

            Dim RectDraw As Rectangle = Me.ClientRectangle
            RectDraw.X += 1
            RectDraw.Y += 1
            RectDraw.Height -= 2
            RectDraw.Width -= 2
            Using borderPen As New Pen(Gui.quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, RectDraw)
            End Using

        Catch ex As Exception

        Finally
            _DrawIntern = False
        End Try
    End Sub
#End Region
#Region "Proterties"
    Friend WriteOnly Property QuavitoDataConn() As QuavitoDbSvrConn
        Set(ByVal value As QuavitoDbSvrConn)
            _DataConn = value
        End Set
    End Property
    Friend WriteOnly Property QuavitoNwSets() As NwSettings
        Set(ByVal value As NwSettings)
            _NwSets = value
        End Set
    End Property
    Friend WriteOnly Property NewPwd() As String
        Set(ByVal value As String)
            _NewPwd = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Runs on the UI thread, which stays responsive only through DoEvents in the pause between
    ''' attempts; success needs both a login and a command result whose ResultDataType is "GetOK"
    ''' ignoring case.
    ''' </summary>
    Private Sub WaitForNewPwd(ByVal Pwd As String)
        Dim timeStart As Date = Now
        Dim IsOK As Boolean = False

        prgBar.Maximum = _TryTimeSec

        Dim params As New QuavitoParameters
        params.Add("Data", New QuavitoParamItem("Data", "GetOK", QuavitoParamDataTypes.tPDTString))

        Dim NwDClnt As QuavitoDbSvrConn = Nothing
        Do

            NwDClnt = New QuavitoDbSvrConn
            With NwDClnt
                .RemoteIP = _NwSets.InitialSvr.Address
                .RemPort = _NwSets.InitialSvr.Port
                .ConnectionRetryIntervall = 5

                If Not .UserLogIn(_DataConn.UserName, _DataConn.UserCompany, Pwd) Then
                Else

                    If .SendCommand("GetOK", params) Then
                        If .ResultDataType.ToLower = "GetOK".ToLower Then
                            IsOK = True
                        Else
                            IsOK = False
                            ' Clamped because elapsed time can exceed the bar maximum, and a
                            ' ProgressBar rejects values above Maximum; at 125 s elapsed the bar
                            ' is set to 120.
                            If (Now.Subtract(timeStart).TotalSeconds <= _TryTimeSec) Then
                                prgBar.Value = Now.Subtract(timeStart).TotalSeconds
                            Else
                                prgBar.Value = prgBar.Maximum
                            End If
                            prgBar.Refresh()
                        End If
                    Else
                        IsOK = False

                        If (Now.Subtract(timeStart).TotalSeconds <= _TryTimeSec) Then
                            prgBar.Value = Now.Subtract(timeStart).TotalSeconds
                        Else
                            prgBar.Value = prgBar.Maximum
                        End If
                        prgBar.Refresh()
                    End If

                End If

                If Not IsOK Then

                    .Disconnect()

                    Dim delay As Date = Now

                    ' Sleeps in 10 ms steps while pumping messages, refreshing the bar about every
                    ' tenth step, until cancel or more than _TryWaitTimeSec seconds have passed.
                    Dim cntr As Integer = 0
                    Do While True
                        Thread.Sleep(10)
                        Application.DoEvents()
                        cntr += 1
                        If cntr >= 10 Then
                            cntr = 0
                            If (Now.Subtract(timeStart).TotalSeconds <= _TryTimeSec) Then
                                prgBar.Value = Now.Subtract(timeStart).TotalSeconds
                            Else
                                prgBar.Value = prgBar.Maximum
                            End If
                            prgBar.Refresh()
                        End If
                        If _Cancel Or (Now.Subtract(delay).TotalSeconds > _TryWaitTimeSec) Then Exit Do
                    Loop
                End If

            End With

            ' The nested Finally blocks make Disconnect run and the reference clear even if
            ' UserLogOut throws.
            If Not NwDClnt Is Nothing Then
                Try
                    NwDClnt.UserLogOut()
                Finally
                    Try
                        NwDClnt.Disconnect()
                    Finally
                        NwDClnt = Nothing
                    End Try
                End Try
            End If

            ' Checked only after the pause, so the total can overrun: an attempt failing at 118 s
            ' pauses until about 123 s before the loop ends.
            If IsOK Or _Cancel Or (Now.Subtract(timeStart).TotalSeconds > _TryTimeSec) Then Exit Do
        Loop

        If Not NwDClnt Is Nothing Then
            Try
                NwDClnt.UserLogOut()
            Finally
                Try
                    NwDClnt.Disconnect()
                Finally
                    NwDClnt = Nothing
                End Try
            End Try
        End If


        If IsOK Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.DialogResult = Windows.Forms.DialogResult.No
        End If


    End Sub

    ''' <summary>
    ''' Refreshing and pumping messages first gets the label and border painted before WaitForNewPwd
    ''' blocks the UI thread.
    ''' </summary>
    Private Sub frmPwdWait_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
        If _firstCall = False Then Exit Sub
        _firstCall = False

        Label1.Refresh()
        Me.Refresh()
        Application.DoEvents()
        Me.Invalidate()
        Application.DoEvents()

        WaitForNewPwd(_NewPwd)

    End Sub
End Class
