Imports Weltenor.Common.Gui
Imports Weltenor.Common.DataAcc.DataExchange
Imports Weltenor.Common.DataAcc.DataTransportClasses.Personal

''' <summary>
''' Person data page of ucStdPers: the main data page (ucChld_PersMainData) whose host stores the
''' person. Saving hands the person on through QuavitoDataCtrlEvent (SaveRequset, EventData = the
''' person); Ctrl+W, Ctrl+Z and Ctrl+B ask the host for the next step, the previous step and saving.
''' </summary>
Public Class ucChldPersData
    Inherits ucChld_PersMainData
    Implements ITmxGuiBaseMemberOld

    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent
    Public Event QuavitoDataCtrlEvent As TmxGuiCommonEventHandlerOld

    ''' <summary>Takes the nation list and the person to show (Nothing for a new person).</summary>
    Friend Overloads Function QuavitoInitCtrl(ByVal Nations As TmxSelectionItemCollection, ByVal Item As TmxPersonItem) As Boolean
        FillNations(Nations)
        Return ShowItem(Item)
    End Function

    Friend Overloads Function QuavitoInitCtrl(ByVal Item As TmxPersonItem) As Boolean
        Return ShowItem(Item)
    End Function

    ''' <summary>Database key of the person shown, -1 for none.</summary>
    Friend Function QuavitoCrntPersID() As Integer
        If _Item Is Nothing Then Return -1
        Return _Item.IDint32
    End Function

    Friend Sub QuavitoRefresh()
        Me.Refresh()
    End Sub

    Protected Overrides Sub SaveItem(ByVal Item As TmxPersonItem)
        RaiseEvent QuavitoDataCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.SaveRequset, CObj(Item)))
    End Sub

    Private Sub ucChldPersData_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyDown
        If Not e.Control Then Exit Sub
        Select Case e.KeyCode
            Case Keys.W
                e.SuppressKeyPress = True
                RaiseEvent TmxCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepNextRequst))
            Case Keys.Z
                e.SuppressKeyPress = True
                RaiseEvent TmxCtrlEvent(Me, New QuavitoGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepPrevRequst))
            Case Keys.B
                e.SuppressKeyPress = True
                Dim Itm As TmxPersonItem = ItemFromFields()
                If Itm IsNot Nothing Then SaveItem(Itm)
        End Select
    End Sub

End Class
