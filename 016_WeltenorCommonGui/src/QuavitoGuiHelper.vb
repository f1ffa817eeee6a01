#Region "   MISCELLANEOUS NOTES & HISTORY"


#End Region

Option Strict On


#Region "   Some notes "


#End Region

''' <summary>
''' Shared helpers only. The class keeps no state.
''' </summary>
Public Class QuavitoGuiHelper

    ''' <summary>
    ''' Add desired handler to desired event in given control
    ''' </summary>
    ''' <param name="CtrlHdlrDelegate">GuiCommonEventHandler,
    '''         this will be considered first</param>
    ''' <param name="KeyDownHdl">KeyEventHandler for KeyDown event
    '''         this will be considered if CtrlHdlrDelegate is Nothing</param>
    ''' <param name="AddHdlr">True to add handler, False to remove</param>
    ''' <returns>Returns true if removal was successful</returns>
    Public Shared Function StepHandlerControling(ByVal C As Control, _
                    ByVal CtrlHdlrDelegate As TmxGuiCommonEventHandlerOld, _
                    ByVal KeyDownHdl As KeyEventHandler, _
                    ByVal AddHdlr As Boolean) As Boolean
        ' GetKey records whether the KeyDown step ran without error. The outer Catch uses it
        ' to avoid wiring the key handler a second time.
        Dim GetKey As Boolean = False
        Try
            ' The result stays True unless the fallback in the outer Catch itself fails. That
            ' includes calls where both delegates are Nothing and nothing is wired.
            StepHandlerControling = True
            ' The cast throws when C does not implement IQuavitoGuiBaseMemberOld. The outer
            ' Catch then falls back to wiring KeyDownHdl onto C's KeyDown event.
            Dim CtrlBse As IQuavitoGuiBaseMemberOld = CType(C, IQuavitoGuiBaseMemberOld)
            If CtrlHdlrDelegate IsNot Nothing Then
                '=== assumption: given handler-Sub implements GuiCommon ===
                If AddHdlr Then
                    AddHandler CtrlBse.TmxCtrlEvent, CtrlHdlrDelegate
                Else
                    RemoveHandler CtrlBse.TmxCtrlEvent, CtrlHdlrDelegate
                End If

            ElseIf KeyDownHdl IsNot Nothing Then
                '=== assumption: given handler-Sub implements KeyDown ===
                Try
                    GetKey = True
                    ' Control declares KeyDown, so this lookup finds the event for any
                    ' control.
                    Dim KeyDown As System.Reflection.EventInfo = C.GetType().GetEvent("KeyDown")
                    If KeyDown IsNot Nothing Then
                        If AddHdlr Then
                            KeyDown.AddEventHandler(C, KeyDownHdl)
                        Else
                            KeyDown.RemoveEventHandler(C, KeyDownHdl)
                        End If
                    End If
                Catch ex As Exception
                    GetKey = False
                End Try
            End If
        Catch ex As Exception

            Try
                ' Reached only when the KeyDown step has not already run, for example when the
                ' cast failed before it.
                If KeyDownHdl IsNot Nothing And Not GetKey Then
                    '=== Add the Form's KeyDownHandler ===
                    Dim HostKeyDown As System.Reflection.EventInfo = C.GetType().GetEvent("KeyDown")
                    If HostKeyDown IsNot Nothing Then
                        If AddHdlr Then
                            HostKeyDown.AddEventHandler(C, KeyDownHdl)
                        Else
                            HostKeyDown.RemoveEventHandler(C, KeyDownHdl)
                        End If
                    End If
                End If
            Catch ex2 As Exception
                StepHandlerControling = False
            End Try
        End Try


    End Function

    ''' <summary>
    ''' Add desired handler to desired event in given control
    ''' </summary>
    ''' <param name="CtrlHdlrDelegate">GuiCommonEventHandler,
    '''         this will be considered first</param>
    ''' <param name="KeyDownHdl">KeyEventHandler for KeyDown event
    '''         this will be considered if CtrlHdlrDelegate is Nothing</param>
    ''' <param name="AddHdlr">True to add handler, False to remove</param>
    ''' <returns>Returns true if removal was successful</returns>
    Public Shared Function StepHandlerControling(ByVal C As Control, _
                    ByVal CtrlHdlrDelegate As TmxGuiCommonEventHandlerOld, _
                    ByVal KeyDownHdl As KeyEventHandler, _
                    ByVal AddHdlr As Boolean, ByVal AddBoth As Boolean) As Boolean
        Dim GetKey As Boolean = False
        Try
            StepHandlerControling = True
            ' With AddBoth the KeyDown handler is wired before the cast, so it is attached
            ' even when C lacks the interface. Without AddBoth, KeyDownHdl is used only by the
            ' fallback in the Catch.
            If AddBoth Then
                '=== assumption: given handler-Sub implements KeyDown ===
                Try
                    ' GetKey is set even when KeyDownHdl is Nothing. The fallback also checks
                    ' KeyDownHdl, so nothing is wired in that case.
                    GetKey = True
                    If KeyDownHdl IsNot Nothing Then
                        Dim KeyDown As System.Reflection.EventInfo = C.GetType().GetEvent("KeyDown")
                        If KeyDown IsNot Nothing Then
                            If AddHdlr Then
                                KeyDown.AddEventHandler(C, KeyDownHdl)
                            Else
                                KeyDown.RemoveEventHandler(C, KeyDownHdl)
                            End If
                        End If
                    End If
                Catch ex As Exception
                    GetKey = False
                End Try

            End If
            Dim CtrlBse As IQuavitoGuiBaseMemberOld = CType(C, IQuavitoGuiBaseMemberOld)
            If CtrlHdlrDelegate IsNot Nothing Then
                '=== assumption: given handler-Sub implements GuiCommon ===
                If AddHdlr Then
                    AddHandler CtrlBse.TmxCtrlEvent, CtrlHdlrDelegate
                Else
                    RemoveHandler CtrlBse.TmxCtrlEvent, CtrlHdlrDelegate
                End If

            End If

        Catch ex As Exception

            Try
                ' After a successful AddBoth KeyDown step GetKey is True, so the handler is
                ' not added a second time.
                If KeyDownHdl IsNot Nothing And Not GetKey Then
                    '=== Add the Form's KeyDownHandler ===
                    Dim HostKeyDown As System.Reflection.EventInfo = C.GetType().GetEvent("KeyDown")
                    If HostKeyDown IsNot Nothing Then
                        If AddHdlr Then
                            HostKeyDown.AddEventHandler(C, KeyDownHdl)
                        Else
                            HostKeyDown.RemoveEventHandler(C, KeyDownHdl)
                        End If
                    End If
                End If
            Catch ex2 As Exception
                StepHandlerControling = False
            End Try
        End Try


    End Function

#Region "      Get focused Control"

    ''' <summary>
    ''' Get focused Control
    ''' </summary>
    ''' <returns>A Control that has input focus</returns>
    ''' <remarks>Can return null if no child Control has focus.</remarks>
    Public Shared Function GetFocusedControl(ByVal ContainerControl As Control) As Control
        Try
            Dim FocusedControl As Control = Nothing
            Dim T As Control
            Dim U As Control
            ' Only descendants are examined, never ContainerControl itself. A container with
            ' no children returns Nothing.
            For Each T In ContainerControl.Controls

                ' Focused is true only on the control holding focus, not on its parents, so
                ' each child must also be searched recursively.
                If T.Focused Then
                    FocusedControl = T
                    Exit For
                End If
                ' Depth-first in child order: the first focused control found wins.
                U = GetFocusedControl(T)
                If U IsNot Nothing Then
                    FocusedControl = U
                    Exit For
                End If
            Next
            Return FocusedControl
        Catch ex As Exception
            ' A Nothing container or any failure during the walk yields Nothing, the same
            ' result as no focused child.
            Return Nothing
        End Try
    End Function


#End Region



End Class
