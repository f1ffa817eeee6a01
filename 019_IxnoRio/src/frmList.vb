' Shows a ComboList as a pop-up selection list sized to a set number of rows. Load sizes the list
' and the form's client area from ItemHeight and the row count. Resize then keeps the list height
' in step with the form, and _IsInternal stops the two from feeding back into each other. A form
' click, Enter or Escape, a row click and deactivation all lead to SelClosing, guarded by
' _Closing. Hiding the form raises SelNotVisible separately.
Imports Weltenor.Common
Imports Weltenor.Common.Gui
Imports System.Windows.Forms

Friend Class frmList
    ''' <summary>
    ''' Closing will show recent row and loose focus
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="e"></param>
    Friend Shadows Event SelClosing(ByVal Sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' Visibleproperty changed to false
    ''' </summary>
    ''' <param name="Sender"></param>
    ''' <param name="e"></param>
    Friend Shadows Event SelNotVisible(ByVal Sender As Object, ByVal e As System.EventArgs)

    ''' <summary>
    ''' Row count read in Load to size the list; values below 3 are stored as 3, so setting 1 gives
    ''' 3.
    ''' </summary>
    Public Property ShownListItems() As Integer
        Get
            Return _ListItems
        End Get
        Set(ByVal value As Integer)
            If value < 3 Then
                _ListItems = 3
            Else
                _ListItems = value
            End If
        End Set
    End Property
    Private _ListItems As Integer = 10
    ''' <summary>
    ''' True while this form sets its own ClientSize, so the Resize handler ignores the Resize that
    ''' change raises.
    ''' </summary>
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Set by the first closing trigger; while it stays true, later triggers raise no further
    ''' SelClosing.
    ''' </summary>
    Private _Closing As Boolean = False
#Region "Local Form Events"
    Private Sub frmList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub
    Private Sub frmList_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground

        With Me.ComboList
            .Location = New System.Drawing.Point(0, 0)
            .Width = Me.ClientSize.Width
            .Anchor = AnchorStyles.Left Or AnchorStyles.Right Or AnchorStyles.Top
            .UseFooter = False
            .UseHeader = False
            .UseTitle = False
            .EnterIsDblClick = False
            ' With an ItemHeight of 16 and the default 10 rows, the list becomes 160 pixels tall.
            .Height = .ItemHeight * Me._ListItems
        End With

        _IsInternal = True
        Me.ClientSize = New System.Drawing.Size(Me.Width, Me.ComboList.Height)
        _IsInternal = False
    End Sub
    Private Sub frmList_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        Me.ComboList.Focus()
    End Sub
    Private Sub frmList_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not _IsInternal Then
            Try
                _IsInternal = True
                ' Uses the outer Height, then fits the client area to the list so the form wraps
                ' it exactly.
                Me.ComboList.Height = Me.Height
                Me.ClientSize = New System.Drawing.Size(Me.Width, Me.ComboList.Height)
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub
#End Region
#Region "ComboList Events"
    ''' <summary>
    ''' Escape and Enter share this handler, so both close the list the same way.
    ''' </summary>
    Private Sub ComboList_QuavitoEnterPressed(ByVal Sender As Object, ByVal e As System.EventArgs) Handles ComboList.QuavitoEscapePressed, ComboList.QuavitoEnterPressed
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub
    Private Sub ComboList_QuavitoRowClicked(ByVal Sender As Object, ByVal e As Weltenor.Common.Gui.QuavitoCcListEventArgs) Handles ComboList.QuavitoRowClicked
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub
#End Region
#Region "Local Form Events"
    Private Sub frmList_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Raised on each hide, whether or not _Closing is set.
    ''' </summary>
    Private Sub frmList_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        If Not Me.Visible Then
            RaiseEvent SelNotVisible(Me, e)
        End If
    End Sub

#End Region
End Class
