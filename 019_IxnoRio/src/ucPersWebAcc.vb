Public Class ucPersWebAcc

#Region "Private Attributes"

    '*** Used Objects 
    Dim _GtwAcc As QuavitoGateWayAccess

    '*** data / info 
    Dim _Start As DateTime
    Dim _End As DateTime
    Dim _FzgDbID As Integer = -1
    Dim _PersDbID As Integer = -2
    Dim _IsToUpdate As Boolean = False

    '*** active data object
    Dim _CrntData As Weltenor.Common.DataAcc.DataTransportClasses.Personal.TmxPersonItem

#End Region

#Region " C'tors +  D'tor"

    Public Sub New()

        ' Dieser Aufruf ist für den Windows Form-Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu. 

    End Sub

#End Region

#Region "Events and Delegates"

#End Region

#Region "Properties"

#End Region

#Region "Public Functions"

    Friend Function QuavitoInitControl(ByVal GtwAcc As QuavitoGateWayAccess) As Boolean
        Try
            QuavitoInitControl = True

            _GtwAcc = GtwAcc

            chldWebAcc.QuavitoInitControl(_GtwAcc)
            ' --- start doing something good

            Me.Refresh()

            persSel.QuavitoUseDates = False
            persSel.QuavitoInitControl(_GtwAcc, True)

        Catch ex As Exception
            ' Any failure is only reported as False, never rethrown.
            QuavitoInitControl = False
        End Try
    End Function

#End Region

#Region "Private Functions"



#End Region

#Region "GUI Controls"

#Region "GUI Events"

#End Region

#End Region

#Region "Error Codes"

#End Region

    Private Sub ucPersWebAcc_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        ' paint nice border
        Try
            Dim rc As Rectangle
            rc = Me.ClientRectangle
            ' Inset by 1 px on each side so the 2 px pen, which is centred on the line, stays
            ' inside the client area. For 1000x690 the rectangle is (1,1) 998x688.
            rc.X += 1
            rc.Y += 1
            rc.Height -= 2
            rc.Width -= 2
            Using borderPen As New Pen(Weltenor.Common.Gui.quavitoGuiColors.CtrlBorder, 2)
                e.Graphics.DrawRectangle(borderPen, rc)
            End Using
        Catch
        End Try
    End Sub


    Private Sub persSel_QuavitoListSelection(ByVal Sender As Object, ByVal e As QuavitoListSelectionEventArgs) Handles persSel.QuavitoListSelection
        ' Needs QuavitoInitControl to have set _GtwAcc first. The selected item must be a
        ' QuavitoDbAccBase, and its IDint32 is used as the person's DbID.
        chldWebAcc.SetNewPerson(_GtwAcc.ListOfPersons.FindPersByDbID(CType(e.SelectedItem, Weltenor.Common.DataAcc.DataExchange.QuavitoDbAccBase).IDint32))
    End Sub


End Class
