' Builds a German text summary of the network and program settings and shows it in Label1. The two
' source panels are handed in through write-only properties, and ShowSettings reads their controls
' directly each time it is called. It therefore has to be called after assigning them, and again
' after they change. Missing network settings appear as "???", and any exception replaces the
' whole summary with an error message. A click on the OK button is passed on as an EventOk
' notification.
Imports Weltenor.Common.Gui

Public Class ucChldSettsOverView

#Region "EventRaising"

    Public Event QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As QuavitoGuiCommonEventArgsOld)

#End Region

    ''' <summary>
    ''' Both panels stay Nothing until assigned, and ShowSettings checks each one for Nothing before
    ''' reading it.
    ''' </summary>
    Private _NwSets As ucChldNwSetts = Nothing
    Private _PrgSets As ucChldPrgSetts = Nothing
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public WriteOnly Property QuavitoNwSets() As ucChldNwSetts
        Set(ByVal value As ucChldNwSetts)
            Me._NwSets = value
        End Set
    End Property

    Public WriteOnly Property QuavitoPrgSets() As ucChldPrgSetts
        Set(ByVal value As ucChldPrgSetts)
            Me._PrgSets = value
        End Set

    End Property


    Public Sub ShowSettings()


        Dim strText As String = String.Empty
        Dim strAutUpd As String
        Dim strTipOfDay As String

        Try
            If Me._NwSets Is Nothing Then

                strText = "IP/Domain des initialen Servers: ???" & vbCrLf & _
                "Port des initialen Servers: ???" & vbCrLf & _
                "Ihre Weltenor-Kundennr.: ???" & vbCrLf & vbCrLf

            Else

                strText = "IP/Domain des initialen Servers: " & Me._NwSets.txtAdr.Text & vbCrLf & _
                "Port des initialen Servers: " & Me._NwSets.txtPort.Text & vbCrLf & _
                "Ihre Weltenor-Kundennr.: " & Me._NwSets.txtClt.Text & vbCrLf & vbCrLf

            End If

            ' Without program settings only the update line is written, showing "Nein", and the
            ' output directory line is left out.
            If Me._PrgSets Is Nothing Then

                strText = strText & "Automatisch nach Updates suchen: Nein" & vbCrLf

            Else
                strAutUpd = "Nein"
                strTipOfDay = "Nein"

                If Me._PrgSets.chkAutoUpd.Checked = True Then
                    strAutUpd = "Ja"
                End If
                If Me._PrgSets.chkTipOfDay.Checked = True Then
                    strTipOfDay = "Ja"
                End If

                strText = strText & "Automatisch nach Updates suchen: " & strAutUpd & vbCrLf
                ' The directory line has no trailing line break because it is the last line of the
                ' summary.
                strText = strText & "Ausgabeverz.: " & Me._PrgSets.QuavitoBaseDir
            End If

            Me.Label1.Text = strText


        Catch ex As Exception

            ' Any exception raised while reading the panels replaces the partly built text with
            ' this message instead of showing an incomplete summary.
            Me.Label1.Text = "Leider trat ein Fehler auf. Die Daten können nicht angezeigt werden."

        End Try


    End Sub


    Private Sub quavitoBtnOK_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles quavitoBtnOK.QuavitoCtrlEvent
        RaiseEvent QuavitoCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(QuavitoGuiCommonEventTypesOld.EventOk))

    End Sub
End Class
