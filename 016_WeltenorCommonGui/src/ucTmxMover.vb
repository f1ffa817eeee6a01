' Defines two event argument types and a stepper bar user control that holds a caption label and
' previous/next buttons. Ctrl key shortcuts on the control, and control events from the two
' buttons, both end in TmxCtrlEvent, raised with an old-style argument that asks to step back,
' step forward or close. KeyDown and KeyUp keep the modifier flags up to date. On load and on
' every resize, the next button is pulled back inside the right edge.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Windows.Forms
Imports System.Drawing
Imports System.ComponentModel
Imports TmxGlobalDTC
Imports um_gui

''' <summary>
''' Carries a function ID and an optional description; any ID below -1 is clamped to -1, so -1 is
''' the lowest value a handler can see.
''' </summary>
Public Class TmxStepperFunctionEventArgs
    Inherits EventArgs
    Dim _FctnID As Integer = -1
    Dim _FctnDesc As String = String.Empty

    Public Sub New(ByVal xFunctionID As Integer)
        If xFunctionID < -1 Then
            _FctnID = -1
        Else
            _FctnID = xFunctionID
        End If
    End Sub
    Public Sub New(ByVal xFunctionID As Integer, ByVal xFunctionDescription As String)
        If xFunctionID < -1 Then
            _FctnID = -1
        Else
            _FctnID = xFunctionID
        End If
        ' Joining String.Empty turns a Nothing description into "" before Trim, so "  Save "
        ' becomes "Save" and Nothing becomes "".
        _FctnDesc = (String.Empty & xFunctionDescription).Trim
    End Sub
    ReadOnly Property FunctionID() As Integer
        Get
            Return _FctnID
        End Get
    End Property

    ReadOnly Property FunctionDescription() As String
        Get
            Return _FctnDesc
        End Get
    End Property
End Class
''' <summary>
''' Reports which mouse buttons and modifier keys were involved in a click; unset values default to
''' NoButton and False.
''' </summary>
Public Class TmxMoverClickEventArgs
    Inherits EventArgs
    Private _MouseButton As TmxClickMouseButtons = TmxClickMouseButtons.NoButton
    Private _IsCtrlKey As Boolean = False
    Private _IsShiftKey As Boolean = False
    Private _IsAltKey As Boolean = False
    Private _IsAltGrKey As Boolean = False

    Sub New()
    End Sub

    Sub New(ByVal Buttons As TmxClickMouseButtons)
        _MouseButton = Buttons
    End Sub

    ''' <summary>
    ''' Parameter order is Shift, Ctrl, Alt, AltGr, which differs from the order of the properties
    ''' below.
    ''' </summary>
    Sub New(ByVal Buttons As TmxClickMouseButtons, ByVal ShiftKey As Boolean, _
            ByVal CtrlKey As Boolean, ByVal AltKey As Boolean, ByVal AltGrKey As Boolean)
        _MouseButton = Buttons
        _IsShiftKey = ShiftKey
        _IsAltKey = AltKey
        _IsAltGrKey = AltGrKey
        _IsCtrlKey = CtrlKey

    End Sub

    ReadOnly Property ClickButtons() As TmxClickMouseButtons
        Get
            Return _MouseButton
        End Get
    End Property

    ReadOnly Property IsShiftKey() As Boolean
        Get
            Return _IsShiftKey
        End Get
    End Property

    ReadOnly Property IsCtrlKey() As Boolean
        Get
            Return _IsCtrlKey
        End Get
    End Property

    ReadOnly Property IsAltKey() As Boolean
        Get
            Return _IsAltKey
        End Get
    End Property

    ReadOnly Property IsAltGrKey() As Boolean
        Get
            Return _IsAltGrKey
        End Get
    End Property


End Class


<Designer(GetType(System.Windows.Forms.Design.ParentControlDesigner))> _
Partial Public Class ucTmxMover
    Inherits System.Windows.Forms.UserControl
    Implements ITmxGuiBaseMemberOld
    ''' <summary>
    ''' Modifier flags, overwritten on every KeyDown and KeyUp of the control itself.
    ''' </summary>
    Private _IsCtrlKey As Boolean = False
    Private _IsShiftKey As Boolean = False
    Private _IsAltKey As Boolean = False
    Private _IsAltGrKey As Boolean = False
    Private _EvtIdent As String = String.Empty
    ''' <summary>
    ''' Last button event argument forwarded by CtrlHandlingEx; a repeated delivery of an equal
    ''' argument is ignored.
    ''' </summary>
    Private _LastEvtArg As New TmxGuiCommonEventArgs

    Public Event TmxCancel As TmxMoverClickEventHandler
    Public Event TmxOK As TmxMoverClickEventHandler
    Public Event TmxSave As TmxMoverClickEventHandler
    Public Event TmxDelete As TmxMoverClickEventHandler
    Public Event TmxRetry As TmxMoverClickEventHandler
    Public Event TmxAbbort As TmxMoverClickEventHandler
    Public Event TmxHelp As TmxMoverClickEventHandler
    Public Event TmxCtrlEvent As TmxGuiCommonEventHandlerOld Implements ITmxGuiBaseMemberOld.TmxCtrlEvent

    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        ' This clears the designer placeholder text here, so a caption the host sets before the
        ' first display is kept.
        Label1.Text = ""

    End Sub
#Region "Properties"
    ''' <summary>
    ''' Refresh repaints at once so the button shows or hides immediately; the Enabled setters below
    ''' do not repaint.
    ''' </summary>
    Public Property TmxNextVisible() As Boolean
        Get
            Return tmxBtnNext.Visible
        End Get
        Set(ByVal value As Boolean)
            tmxBtnNext.Visible = value
            Refresh()
        End Set
    End Property
    Public Property TmxPrevVisible() As Boolean
        Get
            Return tmxBtnPrev.Visible
        End Get
        Set(ByVal value As Boolean)
            tmxBtnPrev.Visible = value
            Refresh()
        End Set
    End Property
    Public Property TmxNextEnabled() As Boolean
        Get
            Return tmxBtnNext.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmxBtnNext.Enabled = value
        End Set
    End Property
    Public Property TmxPrevEnabled() As Boolean
        Get
            Return tmxBtnPrev.Enabled
        End Get
        Set(ByVal value As Boolean)
            tmxBtnPrev.Enabled = value
        End Set
    End Property
    ''' <summary>
    ''' Default indexer: finds the first child whose button type mode matches and reads or sets its
    ''' visibility. Each child is cast to ucTmxButton, and any exception during the search makes Get
    ''' return False and Set change nothing. If no child matches, Get returns False.
    ''' </summary>
    Default Public Property TmxIsVisible(ByVal ButtonType As TmxBtnTypeModes) As Boolean
        Get
            Try
                Dim bRet As Boolean = False
                For Each Ctrl As Control In Controls
                    If CType(Ctrl, ucTmxButton).QuavitoButtonTypeMode = ButtonType Then
                        bRet = Ctrl.Visible
                        Exit For
                    End If
                Next
                Return bRet
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)

            Try
                For Each Ctrl As Control In Controls
                    If CType(Ctrl, ucTmxButton).QuavitoButtonTypeMode = ButtonType Then
                        Ctrl.Visible = Value
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try
        End Set
    End Property
    ''' <summary>
    ''' Shadows the base Text so the caption lives in Label1; joining String.Empty stores "" for a
    ''' Nothing value.
    ''' </summary>
    Public Shadows Property Text() As String
        Set(ByVal strText As String)
            Label1.Text = String.Empty & strText
        End Set
        Get
            Return Label1.Text
        End Get
    End Property


#End Region

    ''' <summary>
    ''' A click is forwarded only when the next button is both enabled and visible, so the Ctrl+W
    ''' shortcut cannot bypass a disabled or hidden button.
    ''' </summary>
    Public Sub TmxClickNext()
        With tmxBtnNext
            If .Enabled And .Visible Then
                .QuavitoClickExtern()
            End If
        End With
    End Sub


    ''' <summary>
    ''' Acts on the previous button under the same enabled-and-visible rule; reached through Ctrl+Z.
    ''' </summary>
    Public Sub TmxClickPreview()
        With tmxBtnPrev
            If .Enabled And .Visible Then
                .QuavitoClickExtern()
            End If
        End With
    End Sub

    Private Sub ucTmxMover_ControlAdded(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlAdded
        Try
            ' Only buttons and labels are expected as children. Any other type brings up a
            ' critical message box, and this handler leaves the control in place.
            If Not TypeOf e.Control Is ucTmxButton And Not TypeOf e.Control Is ccTmxButton And Not TypeOf e.Control Is Label Then
                MsgBox("Nur ucTmxButton- oder ccTmxButton-Steuerelemente oder davon abgeleitete Steuerelemente zulässig!", MsgBoxStyle.Critical, "Ungültiger Typ")
                Exit Sub
            Else

            End If
        Catch ex As Exception

        End Try

    End Sub

    Private Sub ucTmxMover_ControlRemoved(ByVal sender As Object, ByVal e As System.Windows.Forms.ControlEventArgs) Handles Me.ControlRemoved
        Try
            ' RemoveHandler on a handler that was never attached has no effect, so detaching is
            ' harmless for buttons wired in other ways.
            If TypeOf e.Control Is ucTmxButton Then
                With CType(e.Control, ucTmxButton)
                    RemoveHandler .QuavitoClickExtended, AddressOf TmxBtnClickHandling
                    RemoveHandler .QuavitoCtrlEvent, AddressOf CtrlHandling
                End With
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub ucTmxMover_KeyDown(ByVal Sender As Object, ByVal E As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        _IsAltKey = E.Alt
        _IsCtrlKey = E.Control
        _IsShiftKey = E.Shift
        ' AltGr is derived as Alt and Ctrl held together; for example, pressing Ctrl+Alt sets all
        ' three of Alt, Ctrl and AltGr to True.
        _IsAltGrKey = _IsAltKey And _IsCtrlKey
        If _IsCtrlKey Then
            ' Ctrl+W steps next, Ctrl+Z steps previous and Ctrl+B raises a close request.
            ' SuppressKeyPress keeps each of these keys from producing a KeyPress character.
            Select Case E.KeyCode
                Case Keys.W
                    E.SuppressKeyPress = True
                    TmxClickNext()
                Case Keys.Z
                    E.SuppressKeyPress = True
                    TmxClickPreview()
                Case Keys.B
                    E.SuppressKeyPress = True
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.CloseRequest))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Re-reading the flags on release clears a modifier once its key is let go.
    ''' </summary>
    Private Sub ucTmxMover_KeyUp(ByVal Sender As Object, ByVal E As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyUp
        _IsAltKey = E.Alt
        _IsCtrlKey = E.Control
        _IsShiftKey = E.Shift
        _IsAltGrKey = _IsAltKey And _IsCtrlKey
    End Sub

    Private Sub TmxBtnClickHandling(ByVal Sender As Object, ByVal E As MouseEventArgs)

    End Sub

    Private Sub ucTmxMover_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Keeps the next button inside the client area; with width 200, button width 80 and Left
        ' 150, 150 > 120 gives Left = 115, a 5 pixel margin.
        If tmxBtnNext.Left > ClientSize.Width - tmxBtnNext.Width Then
            tmxBtnNext.Left = ClientSize.Width - tmxBtnNext.Width - 5
        End If

        ' The next button is also wired through the Handles clause on CtrlHandlingEx, so each of
        ' its events reaches that handler twice; the _LastEvtArg comparison drops the second
        ' delivery of the same argument.
        AddHandler tmxBtnNext.QuavitoCtrlEvent, AddressOf CtrlHandlingEx
        AddHandler tmxBtnPrev.QuavitoCtrlEvent, AddressOf CtrlHandlingEx


    End Sub

    Private Sub ucTmxMover_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Same right-edge rule as on load, reapplied whenever the control changes size.
        If tmxBtnNext.Left > ClientSize.Width - tmxBtnNext.Width Then
            tmxBtnNext.Left = ClientSize.Width - tmxBtnNext.Width - 5
        End If
    End Sub

    Private Sub CtrlHandling(ByVal Sender As Object, ByVal E As TmxGuiCommonEventArgsOld)
        Dim EvtTyp As TmxGuiCommonEventTypesOld = E.CommonGuiEventType
    End Sub

    ''' <summary>
    ''' Translates a button control event into the old-style TmxCtrlEvent: the previous button maps
    ''' to StepPrevRequst and the next button to StepNextRequst. An argument from any other sender
    ''' is still stored as the last argument but raises nothing.
    ''' </summary>
    Private Sub CtrlHandlingEx(ByVal Sender As Object, ByVal e As TmxGuiCommonEventArgs) Handles tmxBtnNext.QuavitoCtrlEvent
        If Not _LastEvtArg.Equals(e) Then
            _LastEvtArg = e
            If Sender.Equals(tmxBtnPrev) Then
                RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepPrevRequst))
            Else
                If Sender.Equals(tmxBtnNext) Then
                    RaiseEvent TmxCtrlEvent(Me, New TmxGuiCommonEventArgsOld(TmxGuiCommonEventTypesOld.StepNextRequst))
                End If
            End If
        End If
    End Sub

End Class
