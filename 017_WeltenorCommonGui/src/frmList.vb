' Drop-down list window built around ComboList. On Load it hides the list's header, footer and
' title and sizes itself to ShownListItems rows. A click, Enter, Escape or a row click closes it.
' The _Closing flag lets only the first of these requests call Close, and _IsInternal keeps Resize
' from reacting to the form's own size changes.
Option Explicit On

Imports System.Windows.Forms

Friend Class frmList

    ''' <summary>
    ''' Rows to show. Only Load reads it, so ShownListItems has to be set before the form loads to
    ''' take effect.
    ''' </summary>
    Private _ListItems As Integer = 10
    Private _IsInternal As Boolean = False
    ''' <summary>
    ''' Set by the first close request, so events arriving while the form closes do not call Close
    ''' again.
    ''' </summary>
    Private _Closing As Boolean = False


    Sub New()

        InitializeComponent()

    End Sub


    Friend Property ShownListItems As Integer
        Get
            Return _ListItems
        End Get
        Set(value As Integer)
            ' Fewer than three rows are raised to three.
            If value < 3 Then
                _ListItems = 3
            Else
                _ListItems = value
            End If
        End Set
    End Property


    Private Sub frmList_Click(sender As Object, e As System.EventArgs) Handles Me.Click
        'close
        If Not _Closing Then
            _Closing = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Focus is passed on to the list, so keys such as Enter and Escape reach it.
    ''' </summary>
    Private Sub frmList_Enter(sender As Object, e As System.EventArgs) Handles Me.Enter
        ComboList.Focus()
    End Sub

    Private Sub frmList_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Me.BackColor = quavitoGuiColors.CtrlWindowBackground
        With ComboList
            .Location = New Point(0, 0)
            .Width = Me.ClientSize.Width
            .Anchor = AnchorStyles.Left Or AnchorStyles.Top Or AnchorStyles.Right
            .UseFooter = False
            .UseHeader = False
            .UseTitle = False
            .EnterIsDblClick = False
            ' The height is whole rows: ItemHeight 20 with 10 rows gives 200 pixels, which the
            ' client area then takes.
            .Height = .ItemHeight * _ListItems

        End With
        ' The flag makes the Resize handler skip the ClientSize change below.
        _IsInternal = True
        Me.ClientSize = New Size(Me.Width, ComboList.Height)
        _IsInternal = False
    End Sub

    Private Sub frmList_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        'Set Height
        If Not _IsInternal Then
            ' The Finally block resets the flag even if resizing throws, so later user resizes are
            ' still handled.
            Try
                _IsInternal = True
                ' The list takes the form's outer height, and the client area then matches the
                ' list's resulting height.
                ComboList.Height = Me.Height
                Me.ClientSize = New Size(Me.Width, ComboList.Height)
            Finally
                _IsInternal = False
            End Try
        End If
    End Sub

    Private Sub ComboList_Click(sender As Object, e As System.EventArgs) Handles ComboList.Click
        'close
        If Not _Closing Then
            _Closing = True
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Enter and Escape both just close the form.
    ''' </summary>
    Private Sub ComboList_QuavitoEnterPressed(Sender As Object, e As System.EventArgs) Handles ComboList.QuavitoEnterPressed, ComboList.QuavitoEscapePressed
        'close
        If Not _Closing Then
            _Closing = True
            Me.Close()
        End If
    End Sub

    Private Sub ComboList_QuavitoRowClicked(Sender As Object, e As QuavitoCcListEventArgs) Handles ComboList.QuavitoRowClicked
        'close
        If Not _Closing Then
            _Closing = True
            Me.Close()
        End If
    End Sub
End Class
