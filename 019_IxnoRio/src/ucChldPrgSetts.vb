' A settings panel that holds an output base directory in a text box and lets the user pick it
' through a folder dialog shown when ucFldr is clicked. The dialog starts in the typed directory
' if it exists, and its result is written back into the text box. The background colour is fixed
' in the constructor because the overridden BackColor ignores assignments. A click on the OK
' button is passed on as an EventOk notification with this control as sender.
Imports Weltenor.Common.Gui

Public Class ucChldPrgSetts

#Region "EventRaising"

    Public Event QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)

#End Region

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        MyBase.BackColor = quavitoGuiColors.CtrlWindowBackground


    End Sub

    Public Property QuavitoBaseDir() As String
        Get
            Return Me.quavitoTxtBase.Text
        End Get
        Set(ByVal value As String)
            ' Concatenating with String.Empty turns a Nothing value into an empty string, so Trim
            ' never runs on Nothing.
            Me.quavitoTxtBase.Text = (String.Empty & value).Trim
        End Set

    End Property

    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return MyBase.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)

        End Set
    End Property

    Private Function GetPath() As String

        Dim aPath As String = String.Empty

        '' Change the INitial DIR
        If IO.Directory.Exists(Me.quavitoTxtBase.Text) Then
            Me.ucFldr.InitialDirectory = Me.quavitoTxtBase.Text
        Else
            Me.ucFldr.InitialDirectory = GblAppSetting.AppPath
        End If

        Dim aResult As DialogResult = Me.ucFldr.ShowDialog

        Select Case aResult
            Case Windows.Forms.DialogResult.OK
                aPath = Me.ucFldr.SelectedPath
                ' A trailing backslash is added only when missing, so "C:\Data" becomes "C:\Data\"
                ' while "C:\" and an empty path stay unchanged.
                If aPath.EndsWith("\") = False And aPath.Length > 0 Then
                    aPath = aPath & "\"
                End If

            Case Windows.Forms.DialogResult.Cancel

                '' Cancelled; keep the current path
                aPath = Me.quavitoTxtBase.Text
            ' Any result other than OK or Cancel yields an empty string, which ucFldr_Click then
            ' writes into the text box and so clears it.
            Case Else

                '' No folder was selected, return nothing
                aPath = String.Empty

        End Select
        Me.Refresh()
        Return aPath
    End Function


    Private Sub ucFldr_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ucFldr.Click
        Me.quavitoTxtBase.Text = Me.GetPath
    End Sub

    Private Sub quavitoBtnOK_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoBtnOK.QuavitoCtrlEvent
        RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.EventOk))
    End Sub

End Class
