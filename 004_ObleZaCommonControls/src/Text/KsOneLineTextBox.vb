' Provides a single-line, left-aligned text box that accepts any text and turns configurable keys
' into NextControl navigation requests. OnKeyDown checks each key against the forward list and
' then the backward list, raises NextControl with the direction flag and stops the key there.
' Other keys reach the normal TextBox handling. The Multiline setter pins the box to one line
' whatever is assigned, and the Text setter stores Nothing as an empty string.
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Text
    <ToolboxBitmap(GetType(KsOneLineTextBox), "KsNumDecTextBox.bmp")> _
    Public Class KsOneLineTextBox

        Inherits System.Windows.Forms.TextBox
        Implements IKsControlHandler

#Region "Private member vars and properties"

        ''' <summary>
        ''' Enter or Down moves forward and Up moves back, leaving Left and Right to the caret;
        ''' setting either key property to Nothing restores these defaults.
        ''' </summary>
        Private mNextKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Down}
        Private mPrevKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Up}
        Private mStrCtrlID As String = ""
        Private mEnmTabState As KsCtrlTabStates = KsCtrlTabStates.MiddleElement

#End Region

#Region "Initialisation code"

        ''' <summary>
        ''' Designer constructor: after the parameterless constructor has run, it adds the control
        ''' to the given container when one is passed.
        ''' </summary>
        <System.Diagnostics.DebuggerNonUserCode()> _
        Public Sub New(ByVal container As System.ComponentModel.IContainer)

            MyClass.New()

            If (container IsNot Nothing) Then
                container.Add(Me)
            End If

        End Sub

        ''' <summary>
        ''' Runs InitializeComponent and sets left alignment; TextAlign is not overridden in this
        ''' class, so it can still be changed afterwards.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            InitializeComponent()

            MyBase.TextAlign = HorizontalAlignment.Left

        End Sub

#End Region

#Region "Properties"

        ''' <summary>
        ''' Hidden from the property browser; the setter ignores its argument and always writes
        ''' False, so the box stays single-line.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides Property Multiline() As Boolean
            Get
                Return MyBase.Multiline
            End Get
            Set(ByVal Value As Boolean)
                MyBase.Multiline = False
            End Set
        End Property

        ''' <summary>
        ''' Also hidden from the browser, but the value is passed through unchanged.
        ''' </summary>
        <Browsable(False)> _
        Public Overrides Property MaxLength() As Integer
            Get
                Return MyBase.MaxLength
            End Get
            Set(ByVal Value As Integer)
                MyBase.MaxLength = Value
            End Set
        End Property

        Public Overrides Property Text() As String
            Get
                Return MyBase.Text
            End Get
            Set(ByVal Value As String)
                ' "" & Value turns Nothing into an empty string, so the getter never returns
                ' Nothing.
                MyBase.Text = "" & Value
            End Set
        End Property

#End Region

#Region "Overriden Methods"

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Dim ChkKey As Windows.Forms.Keys

            ' Take QuickKeys for () into account.
            For Each ChkKey In mNextKey
                ' Forward keys win over backward keys when a key is in both arrays, and an empty
                ' array matches nothing.
                If (ChkKey = e.KeyCode) Then
                    ' Marking the key handled and leaving before MyBase.OnKeyDown keeps it from
                    ' KeyDown subscribers.
                    e.Handled = True
                    RaiseEvent NextControl(Me, New NextControlEventArgs())
                    Exit Sub
                End If
            Next
            For Each ChkKey In mPrevKey
                If (ChkKey = e.KeyCode) Then
                    e.Handled = True
                    RaiseEvent NextControl(Me, New NextControlEventArgs(False))
                    Exit Sub
                End If
            Next

            MyBase.OnKeyDown(e)

        End Sub

        Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        End Sub

#End Region

#Region "Implementation of IKsControlHandler"

        Public Property ControlID() As String Implements IKsControlHandler.ControlID
            Set(ByVal Value As String)
                ' Nothing is stored as an empty ID.
                mStrCtrlID = "" & Value
            End Set
            Get
                ControlID = mStrCtrlID
            End Get
        End Property

        Public Property ControlTabState() As KsCtrlTabStates Implements IKsControlHandler.ControlTabState
            Get
                ControlTabState = mEnmTabState
            End Get
            Set(ByVal Value As KsCtrlTabStates)
                mEnmTabState = Value
            End Set
        End Property

        Public Event NextControl As NextControlEventHander Implements _
            IKsControlHandler.NextControl

        Public Property NextControlKeys() As Windows.Forms.Keys() Implements _
            IKsControlHandler.NextControlKeys
            Get
                Return mNextKey
            End Get
            Set(ByVal Value As Windows.Forms.Keys())
                ' The array is kept as given, not copied, so later changes to the caller's array
                ' change the active keys.
                If (Value Is Nothing) Then
                    mNextKey = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Down}
                Else
                    mNextKey = Value
                End If
            End Set
        End Property

        Public Property PrevControlKeys() As Windows.Forms.Keys() Implements _
            IKsControlHandler.PrevControlKeys
            Get
                Return mPrevKey
            End Get
            Set(ByVal Value As Windows.Forms.Keys())
                If (Value Is Nothing) Then
                    mPrevKey = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Up}
                Else
                    mPrevKey = Value
                End If
            End Set
        End Property

        Public Sub ProcessNextKey(ByVal e As NextControlEventArgs) Implements IKsControlHandler.ProcessNextKey

        End Sub

#End Region


    End Class
End Namespace
