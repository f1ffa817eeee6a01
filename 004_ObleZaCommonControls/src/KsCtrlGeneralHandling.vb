' Records each direct child's position in its parent's tab order, then decides from that position
' and the requested direction where a key press should move focus. ClassifyKsControls must run on
' a container before its children call NextControlState, because NextControlState only reads the
' ControlTabState that ClassifyKsControls writes. An edge child whose parent implements
' IKsControlHandler hands the key up through ProcessNextKey, so navigation can climb nested
' containers.
Imports System
Imports System.Windows.Forms
Imports System.Drawing

Public Class KsCtrlGeneralHandling

#Region " KS-Controls "

    ''' <summary>
    ''' HandledByParent means the parent's ProcessNextKey has already received the key.
    ''' </summary>
    Public Enum ProcessKeyResults
        NextControlInContainer = 1
        PrevControlInContainer = 2
        HandledByParent = 3
        NextControlInParent = 4
        PrevControlInParent = 5
    End Enum

    Public Shared Function ClassifyKsControls(ByVal Parent As Control) As Boolean
        Dim lowesttabindex, highesttabindex As Integer
        ' Lowest becomes the smallest and highest the largest index:
        ' children at 0, 3 and 7 give first 0 and last 7.
        lowesttabindex = Integer.MaxValue
        highesttabindex = 0

        'lowesttabindex wird hier mit Integer.MaxValue vorbelegt, damit der niedrigste
        'TabIndex der direkt zugehörigen Controls ermittelt wird, auch wenn dieser nicht "0" ist.

        Dim ctrl, parentobject As Control
        Dim ksctrlOb As IKsControlHandler

        'Ermittlung des nierdrigsten und höchsten TabIndex(nur direkt zum Parent Zugehörige Controls)
        For Each ctrl In Parent.Controls
            If ctrl.TabIndex < lowesttabindex Then
                lowesttabindex = ctrl.TabIndex
            End If

            If ctrl.TabIndex > highesttabindex Then
                highesttabindex = ctrl.TabIndex
            End If
        Next

        'Klassifizierung des ersten bzw. letzten Elements in der 
        'TabReihenfolge (nur direkt zum Parent Zugehörige Controls)
        For Each parentobject In Parent.Controls
            If TypeOf parentobject Is IKsControlHandler Then
                ksctrlOb = CType(parentobject, IKsControlHandler)
                ' Lowest is tested before highest, so a lone child (lowest and highest both 2)
                ' becomes FirstElement, and children that share an extreme index all get the same
                ' state.
                Select Case parentobject.TabIndex
                    Case lowesttabindex
                        ksctrlOb.ControlTabState = KsCtrlTabStates.FirstElement
                    Case highesttabindex
                        ksctrlOb.ControlTabState = KsCtrlTabStates.LastElement
                    Case Else
                        ksctrlOb.ControlTabState = KsCtrlTabStates.MiddleElement
                End Select
            End If
        Next

    End Function

    ''' <summary>
    ''' Maps the sender's tab state and e.NextControl (True means forward) to a result; Sender must
    ''' also be a Control, or the cast below fails.
    ''' </summary>
    Public Overloads Shared Function NextControlState(Sender As IKsControlHandler, e As NextControlEventArgs) As ProcessKeyResults

        Dim Contr As Control = CType(Sender, Control)
        Dim parentEditCtrl As IKsControlHandler = Nothing

        'IKsControlHandler des Parent IKsControlHandler "übergeben..."
        If TypeOf Contr.Parent Is IKsControlHandler Then
            parentEditCtrl = CType(Contr.Parent, IKsControlHandler)
        End If

        With Sender
            'Controlzustand Prüfung
            Select Case .ControlTabState

                '###############################################################
                Case KsCtrlTabStates.FirstElement
                    If e.NextControl Then
                        Return ProcessKeyResults.NextControlInContainer
                    Else
                        ' Moving backward off the first element leaves the container: a handling
                        ' parent gets the key, otherwise the caller moves within the parent; with
                        ' no parent the move stays in the container.
                        If Not Contr.Parent Is Nothing Then
                            If parentEditCtrl IsNot Nothing Then
                                parentEditCtrl.ProcessNextKey(e)
                                Return ProcessKeyResults.HandledByParent
                            Else
                                Return ProcessKeyResults.PrevControlInParent
                            End If
                        Else
                            Return ProcessKeyResults.PrevControlInContainer
                        End If
                    End If

                    '###############################################################
                Case KsCtrlTabStates.LastElement 'Letztes Element
                    If e.NextControl Then
                        ' Mirrors the first-element case for forward movement off the last
                        ' element.
                        If Not Contr.Parent Is Nothing Then
                            If parentEditCtrl IsNot Nothing Then
                                parentEditCtrl.ProcessNextKey(e)
                                Return ProcessKeyResults.HandledByParent
                            Else
                                Return ProcessKeyResults.NextControlInParent
                            End If
                        Else
                            Return ProcessKeyResults.NextControlInContainer
                        End If
                    Else
                        Return ProcessKeyResults.PrevControlInContainer
                    End If

                    '###############################################################
                Case KsCtrlTabStates.MiddleElement
                    ' Middle elements stay inside the container in both directions.
                    If e.NextControl Then
                        Return ProcessKeyResults.NextControlInContainer
                    Else
                        Return ProcessKeyResults.PrevControlInContainer
                    End If

            End Select
        End With

    End Function

#End Region

End Class
