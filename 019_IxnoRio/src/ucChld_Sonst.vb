' Sets up a data-entry user control: on Load it gives each direct child the shared key-down relay
' and configures cmbKto as a single-column string list without a header. Entering the control
' focuses txtBuch, and Clear empties its top-level text boxes.
Imports Weltenor.Common.Gui

Public Class ucChld_Sonst
    Implements IQuavitoGuiBaseMemberOld
    ''' <summary>
    ''' One delegate instance is kept in a field so every child receives the same handler.
    ''' </summary>
    Private _KeyDownHdl As New KeyEventHandler(AddressOf Me.KeyDownHandling)
    ''' <summary>
    ''' Holds the current year until BearbJahr assigns another value.
    ''' </summary>
    Private _BearbJahr As Integer = Now.Year

#Region "IQuavitoGuiBaseMember"

    Public Event QuavitoCtrlEvent As TmxGuiCommonEventHandlerOld Implements IQuavitoGuiBaseMemberOld.TmxCtrlEvent
    'Relay-Funktionen: "zwingen" die EventHandler der Parents(also eigentlich seine Childs) alle Controls auch im Slave(dieses Control) zu behandeln
    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As KeyEventArgs) 
        ' A key pressed in any child is raised again as this control's own KeyDown, so its
        ' subscribers see it.
        Me.OnKeyDown(e)
    End Sub
#End Region

    Private Sub ucChld_Sonst_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Enter
        Me.txtBuch.Focus()
    End Sub

    Private Sub ucChld_Sonst_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Strukturelle Initialisierungen
            For Each ctrl As Control In MyBase.Controls
                ' Only direct children are passed; controls nested inside containers are not
                ' visited here.
                QuavitoGuiHelper.StepHandlerControling(ctrl, Nothing, _KeyDownHdl, True)
            Next

            With cmbKto
                ' The single column is as wide as the combo itself.
                Dim lCol As New QuavitoCcListColumn
                With lCol
                    .ColumnWidth = cmbKto.Width
                    .ColumnName = "kto"
                    .ColumnDataType = quavitoCciListDataTypes.tmxe_STRING
                    .HeaderAlignment = ContentAlignment.MiddleLeft
                    .RowAlignment = ContentAlignment.MiddleLeft
                    .HeaderFont = Me.Font
                    .Text = ""
                    .ColumnChecked = False
                End With
                .Headers.Add(lCol)
                .UseHeader = False
            End With
    End Sub


#Region "Bearbeitungsjahr nach aussen geben"

    Friend WriteOnly Property BearbJahr() As Integer
        Set(ByVal value As Integer)
            _BearbJahr = value
        End Set
    End Property

#End Region
    Friend Sub Clear()
        Try
            ' Text boxes inside panels or group boxes are not reached and keep their text.
            For Each lCtl As Control In Controls
                If TypeOf (lCtl) Is TextBox Then
                    CType(lCtl, TextBox).Clear()
                End If
            Next
        Catch ex As Exception
            'NOP
        End Try
    End Sub
End Class
