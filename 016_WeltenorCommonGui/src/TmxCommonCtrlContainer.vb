' Hosts a group of child controls and funnels their navigation requests into one TmxCtrlEvent,
' raised with the container itself as sender. When a control is added, a stepper or mover goes
' into its single slot, and a second one is removed again and rejected with an exception. A child
' implementing ITmxGuiBaseMemberOld has its request event forwarded, and any other child gets a
' KeyDown handler attached through reflection; removal undoes the same hookups. Ctrl+W, Ctrl+Z and
' a close key, pressed on a hooked child or on the container, become next, previous and close
' requests.
Imports TmxGlobalDTC
Imports TmxDataAcc1

Partial Public Class TmxCommonCtrlContainer
    Inherits System.Windows.Forms.UserControl
    Implements ITmxGuiBaseMemberOld

#Region "Event declarations"
    ''' <summary>
    ''' Only one stepper and one mover may sit in the container; ControlAdded fills these slots and
    ''' ControlRemoved clears them.
    ''' </summary>
    Private WithEvents _Stepper As ucTmxStepper = Nothing
    Private WithEvents _Mover As ucTmxMover = Nothing
    ''' <summary>
    ''' These three objects are held for callers only; nothing in this class reads them.
    ''' </summary>
    Private _DaObj As Object
    Private _LogMachine As Object
    Private _ExeptMachine As Object
    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent

#End Region

#Region "Constructors"
    Public Sub New()
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

#End Region

#Region "Properties"
    Public Property DataAccessObject() As Object
        Get
            DataAccessObject = _DaObj
        End Get
        Set(ByVal value As Object)
            _DaObj = value
        End Set
    End Property

    Public Property LogMachine() As Object
        Get
            LogMachine = _LogMachine
        End Get
        Set(ByVal value As Object)
            _LogMachine = value
        End Set
    End Property

    Public Property ExceptionLog() As Object
        Get
            ExceptionLog = _ExeptMachine
        End Get
        Set(ByVal value As Object)
            _ExeptMachine = value
        End Set
    End Property
#End Region

#Region "Controlhandling"
    Private Sub TmxCommonCtrlContainer_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlAdded
        ' Select Case True runs the first case whose condition is true, so a stepper or mover
        ' never reaches the interface hookup in Case Else.
        Select Case True
            Case TypeOf (e.Control) Is ucTmxStepper
                If (_Stepper Is Nothing) Then
                    _Stepper = CType(e.Control, ucTmxStepper)
                Else
                    ' Removing before throwing keeps the rejected control out of Controls. The
                    ' Remove raises ControlRemoved, where Equals fails against the stored stepper,
                    ' so the existing slot stays filled; the exception then reaches whoever called
                    ' Controls.Add.
                    Me.Controls.Remove(e.Control)
                    Throw New ApplicationException("Es darf sich immer nur ein Stepper in diesem Container befinden." & vbCrLf & "Löschen Sie zunächst den vorhandenen Stepper, bevor Sie einen neuen einfügen")
                End If
            Case TypeOf (e.Control) Is ucTmxMover
                If (_Mover Is Nothing) Then
                    _Mover = CType(e.Control, ucTmxMover)
                Else
                    Me.Controls.Remove(e.Control)
                    Throw New ApplicationException("Es darf sich immer nur ein Mover in diesem Container befinden." & vbCrLf & "Löschen Sie zunächst den vorhandenen Mover, bevor Sie einen neuen einfügen")
                End If
            Case Else
                Try
                    ' CType to the interface throws InvalidCastException for a child that does not
                    ' implement it, which sends that child to the KeyDown fallback below.
                    Dim x As ITmxGuiBaseMemberOld = CType(e.Control, ITmxGuiBaseMemberOld)
                    AddHandler x.TmxCtrlEvent, AddressOf CtrlHandling
                Catch ex As Exception
                    Try
                        ' The event is looked up by name, so any child can be wired without a
                        ' compile-time type; every Control-derived child exposes KeyDown.
                        Dim tEvt As System.Reflection.EventInfo = e.Control.GetType.GetEvent("KeyDown")
                        If (tEvt IsNot Nothing) Then
                            Dim kHdl As New System.Windows.Forms.KeyEventHandler(AddressOf KeyDownHandling)
                            tEvt.AddEventHandler(e.Control, kHdl)
                        End If
                    Catch ex2 As Exception
                    End Try
                End Try
        End Select
    End Sub
    Private Sub TmxCommonCtrlContainer_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles MyBase.ControlRemoved
        Select Case True
            Case TypeOf (e.Control) Is ucTmxStepper
                If (Not _Stepper Is Nothing) Then
                    If (_Stepper.Equals(e.Control)) Then _Stepper = Nothing
                End If
            Case TypeOf (e.Control) Is ucTmxMover
                If (Not _Mover Is Nothing) Then
                    If (_Mover.Equals(e.Control)) Then _Mover = Nothing
                End If
            Case Else
                Try
                    Dim x As ITmxGuiBaseMemberOld = CType(e.Control, ITmxGuiBaseMemberOld)
                    RemoveHandler x.TmxCtrlEvent, AddressOf CtrlHandling
                Catch ex As Exception
                    Try
                        Dim tEvt As System.Reflection.EventInfo = e.Control.GetType.GetEvent("KeyDown")
                        If (tEvt IsNot Nothing) Then
                            ' A fresh delegate to the same method on the same instance compares
                            ' equal to the one added earlier, so RemoveEventHandler detaches it.
                            Dim kHdl As New System.Windows.Forms.KeyEventHandler(AddressOf KeyDownHandling)
                            tEvt.RemoveEventHandler(e.Control, kHdl)
                        End If
                    Catch ex2 As Exception
                    End Try
                End Try
        End Select
    End Sub
    Private Sub CtrlHandling(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgsOld)
        ' Only close and the two step requests are passed on; save, delete, cancel and normal
        ' requests stop here. The same args object goes out with Me as sender, so listeners see
        ' the container rather than the child.
        Select Case e.CommonGuiEventType
            Case TmxGuiCommonEventTypesOld.StepNextRequst
                RaiseEvent TmxCtrlEvent(Me, e)
            Case TmxGuiCommonEventTypesOld.CloseRequest
                RaiseEvent TmxCtrlEvent(Me, e)
            Case TmxGuiCommonEventTypesOld.StepPrevRequst
                RaiseEvent TmxCtrlEvent(Me, e)
        End Select
    End Sub
    Private Sub KeyDownHandling(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' For hooked children, Ctrl+W asks for the next step, Ctrl+Z for the previous one and
        ' Ctrl+B for close; suppressing the key press keeps the character from reaching the child.
        If (e.Control) Then
            Select Case e.KeyCode
                Case Keys.W
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepNextRequst))
                Case Keys.Z
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepPrevRequst))
                Case Keys.B
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.CloseRequest))
                Case Else
                    e.SuppressKeyPress = False
            End Select
        End If
    End Sub
    Private Sub TmxCommonCtrlContainer_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The container's own keys match the children's, except that close is Ctrl+C here rather
        ' than Ctrl+B.
        If (e.Control) Then
            Select Case e.KeyCode
                Case Keys.W
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepNextRequst))
                Case Keys.Z
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepPrevRequst))
                Case Keys.C
                    e.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.CloseRequest))
                Case Else
                    e.SuppressKeyPress = False
            End Select
        End If
    End Sub
#End Region

End Class
