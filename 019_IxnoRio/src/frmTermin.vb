' Shows the gateway's appointment and event entries in a list, each marked by a traffic-light icon
' for how close its date is. QuavitoInitControl stores the gateway, makes this form its owner,
' builds the three columns and fills the rows from the gateway's Termine. The Load handler also
' builds the columns, so both paths share Initlist and its guard. The form draws its own border
' when painted, and closes on Return, Escape or the close button.
Imports Weltenor.Common.Helper
Imports Weltenor.Common.Gui

Public Class frmTermin

    ''' <summary>
    ''' Set only in QuavitoInitControl; FillList reads Termine from it, so the list can only be
    ''' filled after that call.
    ''' </summary>
    Private _GtwAcc As QuavitoGateWayAccess


#Region " Eigenschaften "

#End Region

    '**********************************************************************
    ' Sub: New
    '**********************************************************************
#Region "Konstruktoren/Destruktoren"
    Private _FirstCall As Boolean = True
    Private _DrawIntern As Boolean = False
    Public Sub New()

        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

#Region " QuavitoInitControl "
    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            ' The result starts as True and turns False only if a step throws; the exception is
            ' swallowed, and steps done before the failure stay in effect.
            QuavitoInitControl = True
            _GtwAcc = GtwAcc
            _GtwAcc.OwnerControl = Me
            Initlist()
            FillList()

        Catch ex As Exception
            QuavitoInitControl = False
        End Try
    End Function
#End Region


#Region " Private Methoden "
    '-------------------------------------------------------------------------------------
    '  Methoden-Ebene
    '-------------------------------------------------------------------------------------


    '-------------------------------------------------------------------------------------
    'Prozedur: frmTermin_Load
    '-------------------------------------------------------------------------------------
    Private Sub frmTermin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Initlist()
    End Sub

    '-------------------------------------------------------------------------------------
    'Prozedur: me_Paint
    '-------------------------------------------------------------------------------------
    Private Sub me_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        Try
            ' hier wird ein Rahmen um das Formular gezogen
            Dim TheRect As Rectangle = Me.ClientRectangle
            ' The rectangle is inset by one pixel on each side so the 2-pixel pen stays inside the
            ' client area; a 200x100 client gives a rectangle at (1,1) of size 198x98.
            TheRect.X += 1
            TheRect.Y += 1
            TheRect.Height -= 2
            TheRect.Width -= 2
            Using BorderPen As New Pen(quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(BorderPen, TheRect)
            End Using
        Catch ex As Exception
        Finally
            ' Runs even when drawing throws, and paint errors are swallowed so the flag is always
            ' reset.
            _DrawIntern = False
        End Try

    End Sub

    '-------------------------------------------------------------------------------------
    'Prozedur: me_KeyDown
    '-------------------------------------------------------------------------------------
    Private Sub me_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Return) Or (e.KeyCode = Keys.Escape) Then
            Me.Close()
        End If
    End Sub

    '-------------------------------------------------------------------------------------
    'Prozedur: Initlist
    'Funktion: Initialisiert die Header
    '-------------------------------------------------------------------------------------
    Private Sub Initlist()
        With lvwSel
            ' Initlist runs from both QuavitoInitControl and Load. This guard keeps the headers
            ' from being added twice.
            If .Headers.Count > 0 Then
                Return
            End If
            Dim Header As QuavitoCcListColumn
            Header = New QuavitoCcListColumn
            With Header
                ' Column widths 350, 350 and 150 add up to 850 pixels.
                .ColumnWidth = 350
                .ColumnName = "Bez"
                .ColumnDataType = quavitoCciListDataTypes.String
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Termin / Ereignis"
            End With
            .Headers.Add(Header)

            Header = New QuavitoCcListColumn
            With Header
                .ColumnWidth = 350
                .ColumnName = "Ziel"
                .ColumnDataType = quavitoCciListDataTypes.String
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Personal / Fahrzeug"
            End With
            .Headers.Add(Header)
            Header = New QuavitoCcListColumn
            With Header
                .ColumnWidth = 150
                .ColumnName = "Term"
                .ColumnDataType = quavitoCciListDataTypes.DataTime
                .HeaderAlignment = ContentAlignment.MiddleLeft
                .RowAlignment = ContentAlignment.MiddleLeft
                .HeaderFont = Me.Font
                .Text = "Am"
                ' Only the date part of the Term column is shown.
                .DataFormat = "dd/MM/yyyy"
            End With
            .Headers.Add(Header)
        End With
    End Sub

    Private Sub FillList()
        Try
            With Me.lvwSel
                ' Clears old rows first, so calling FillList again does not duplicate entries.
                .Rows.Clear()
                Dim Row As QuavitoCcListRow = Nothing
                Dim Itm As QuavitoCcListItem = Nothing
                For Each Dfp As DateFzgPersItem In _GtwAcc.Termine
                    Row = Nothing

                    ' Birthdays are listed only when their date is today or later; all other
                    ' entries are always listed.
                    If Dfp.IsBirthDay Then
                        ' Vergangene Geburtstage werden nicht gezeigt
                        If Dfp.Ablauf.Date >= Now.Date Then
                            Row = .Rows.Add
                            Itm = Row.Add(Dfp.TerminBez)
                        End If
                    Else
                        Row = .Rows.Add
                        Itm = Row.Add(Dfp.TerminBez)
                    End If

                    ' Itm is set only together with Row, so this check also keeps Itm valid for
                    ' the icon.
                    If Not Row Is Nothing Then
                        Dim Expired As Boolean = True
                        ' Since Expired is True, each branch just tests its condition, and the
                        ' first date already before today picks the icon. Example: Ablauf in 10
                        ' days, WarnRot in 3 days and WarnGelb 2 days ago gives "amp_ge". An
                        ' Ablauf later today is not before midnight today, so it does not count as
                        ' expired.
                        If Expired = (Dfp.Ablauf < Now.Date) Then
                            Itm.ImageKey = "arz_rt"
                        ElseIf Expired = (Dfp.WarnRot < Now.Date) Then
                            Itm.ImageKey = "amp_rt"
                        ElseIf Expired = (Dfp.WarnGelb < Now.Date) Then
                            Itm.ImageKey = "amp_ge"
                        Else
                            Itm.ImageKey = "amp_gn"
                        End If

                        ' Cells are added in header order: the title, then target, then the date
                        ' for the Term column.
                        Row.Add(Dfp.ZielBez)
                        Row.Add(Dfp.Ablauf)
                    End If
                Next
            End With
        Finally
            ' The list is refreshed even if reading the entries throws; the exception still
            ' reaches QuavitoInitControl, which then returns False.
            Me.lvwSel.Refresh()
        End Try
    End Sub
#End Region

    Private Sub btnClose_QuavitoCtrlEvent(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoGuiCommonEventArgs) Handles btnClose.QuavitoCtrlEvent
        ' Closes the form just as Return and Escape do.
        Me.Close()
    End Sub

End Class
