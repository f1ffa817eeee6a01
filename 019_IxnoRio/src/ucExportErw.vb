' Hosts a cash-register export screen: on load it builds a tab bar with one export tab and places
' a child export control beneath it, filling the rest of the client area. QuavitoInitControl then
' hands the gateway access object to this control and the child, and copies the gateway's default
' output directories.
Imports Weltenor.Common.Structures
Imports Weltenor.Gui.QuavitoGui00
Imports QuavitoGlobalDTC.QuavitoGlbDTC00
Imports Weltenor.Common.Configuration
Imports QuavitoKdCtrlDtaTransObj01

Public Class ucExportErw
    Private _GtwAcc As QuavitoGateWayAccess
    'Exports allgemein

    Private Const cSEL_QUAVARIA As Integer = 1

    Private _Intern As Boolean
    Private _Start As Date
    Private _End As Date
    Private _FzgDbID As Integer = -1
    Private _PersDbID As Integer = -1
    Private _UserChgeSelection As Boolean = False
    Private _LastInsikaDir As String = String.Empty
    Private _LastCSVDir As String = String.Empty
    Private _LastShiftDir As String = String.Empty
    Private _LastPdfDir As String = String.Empty

    Private WithEvents QuavariaExp As New ucChld_ExpLxwQuavaria()

    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        With quavitoTab
            .ItemWidth = 150
            .AddItem("Kassenexport", cSEL_QUAVARIA)
        End With

        With QuavariaExp
            .Name = "QuavariaExp"
            .Location = New Point(3, quavitoTab.Top + quavitoTab.Height + 10)
            ' Height reads .Top, so Location must be set first; e.g. client height 500 and top 40
            ' give 500 - 40 - 20 = 440.
            .Height = Me.ClientRectangle.Height - .Top - 20
            .Width = quavitoTab.Width
            .Visible = True
        End With
        Me.Controls.Add(QuavariaExp)

        ' Must follow AddItem, because the ID cSEL_QUAVARIA only exists in the tab bar after it is
        ' added.
        quavitoTab.QuavitoSetToFunctionID(cSEL_QUAVARIA)

    End Sub

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        'Gateway-Access reference
        Try
            ' Assumes success; any exception below, including from the child's TmxInitControl,
            ' returns False but keeps fields already assigned.
            QuavitoInitControl = True

            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            _LastCSVDir = _GtwAcc.DirExptOutCSV
            _LastInsikaDir = _GtwAcc.DirExptOutInsika
            _LastShiftDir = _GtwAcc.DirPdfOutShifts

            QuavariaExp.TmxInitControl(_GtwAcc)

            Me.Refresh()
        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function

End Class
