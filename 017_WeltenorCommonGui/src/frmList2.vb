' A borderless drop-down list form that hosts ComboList and tells its owner when the selection
' should close. Clicks, deactivation and row clicks raise SelClosing, and the _Closing flag keeps
' that to the first trigger. Enter or Escape close the form directly instead. Sizing keeps the
' form's height equal to the list's height, and _IsInternal stops the Resize handler from reacting
' to sizes the form sets itself. SelNotVisible reports each time the form is hidden.
Imports System.Windows.Forms

Friend Class frmList2

#Region "Privates"
    ''' <summary>
    ''' Visible row count; Load sets the list height to ItemHeight * this, e.g. 20 * 10 = 200.
    ''' </summary>
    Private _ListItems As Integer = 10         ' Default
    ''' <summary>
    ''' True while the form changes its own size, so frmList2_Resize skips those changes.
    ''' </summary>
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Set by the first close trigger; later triggers see it and do nothing.
    ''' </summary>
    Private _Closing As Boolean = False
#End Region

#Region "Properties"

    Friend Event SelClosing(ByVal Sender As Object, ByVal e As System.EventArgs)
    Friend Event SelNotVisible(ByVal Sender As Object, ByVal e As System.EventArgs)

    Friend Property ShownListItems() As Integer
        Get
            Return _ListItems
        End Get
        Set(ByVal value As Integer)
            ' At least three rows, so setting 1 stores 3.
            If value < 3 Then
                _ListItems = 3
            Else
                _ListItems = value
            End If
            ComboList.Redraw()
        End Set
    End Property

#End Region

#Region "Load & Exit"
    Private Sub frmList2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Only raises the event and leaves the actual closing to the owner's handler.
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub

    Private Sub frmList2_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub

    Private Sub frmList2_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        ' Passes focus to the list so keyboard input reaches it.
        Me.ComboList.Focus()
    End Sub

    Private Sub frmList2_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground

        With Me.ComboList
            .Location = New System.Drawing.Point(0, 0)
            .Width = Me.ClientSize.Width
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right

            .UseFooter = False
            .UseHeader = False
            .UseTitle = False
            .EnterIsDblClick = False
            ' The height is set after header, footer and title are switched off, so the whole
            ' height holds rows.
            .Height = .ItemHeight * _ListItems
        End With

        ' Guards the Size assignment so the Resize handler does not fire back.
        _IsInternal = True
        Me.Size = New System.Drawing.Size(Me.Width, Me.ComboList.Height)
        _IsInternal = False
    End Sub

    Private Sub frmList2_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        If Not _IsInternal Then
            Try
                _IsInternal = True
                ' On an outside resize the list takes the form height, then the client size is
                ' matched to it; Finally clears the flag even if a step throws.
                Me.ComboList.Height = Me.Height
                Me.ClientSize = New System.Drawing.Size(Me.Width, Me.ComboList.Height)
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub

    Private Sub ComboList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboList.Click
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub

    ''' <summary>
    ''' Both Escape and Enter close the form without raising SelClosing.
    ''' </summary>
    Private Sub ComboList_QuavitoEnterPressed(ByVal Sender As Object, ByVal e As System.EventArgs) Handles ComboList.QuavitoEscapePressed, ComboList.QuavitoEnterPressed
        If Not _Closing Then
            _Closing = True
            Me.Close()
        End If
    End Sub

    Private Sub ComboList_QuavitoRowClicked(ByVal Sender As Object, ByVal e As QuavitoCcListEventArgs) Handles ComboList.QuavitoRowClicked
        If Not _Closing Then
            _Closing = True
            RaiseEvent SelClosing(Me, e)
        End If
    End Sub

    Private Sub frmList2_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' Fires on every hide, whatever the state of _Closing.
        If Not Me.Visible Then RaiseEvent SelNotVisible(Me, e)
    End Sub

#End Region

End Class
