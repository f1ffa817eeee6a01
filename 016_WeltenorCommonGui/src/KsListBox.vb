Imports ObleZa.Common.Controls

Namespace Global.ObleZa.Common.Controls.Lists

    ''' <summary>
    ''' List box of the ObleZa key handling, as the rights panel (ucRghtMgmt) places it: the
    ''' configured keys raise NextControl instead of their normal handling, like the other Ks lists.
    ''' </summary>
    Public Class KsListBox
        Inherits System.Windows.Forms.ListBox
        Implements IKsControlHandler

        Private mNextKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Right}
        Private mPrevKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Left}
        Private mStrCtrlID As String = ""
        Private mEnmTabState As KsCtrlTabStates = KsCtrlTabStates.MiddleElement

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
            For Each ChkKey As Windows.Forms.Keys In mNextKey
                If (ChkKey = e.KeyCode) Then
                    e.Handled = True
                    RaiseEvent NextControl(Me, New NextControlEventArgs())
                    Exit Sub
                End If
            Next
            For Each ChkKey As Windows.Forms.Keys In mPrevKey
                If (ChkKey = e.KeyCode) Then
                    e.Handled = True
                    RaiseEvent NextControl(Me, New NextControlEventArgs(False))
                    Exit Sub
                End If
            Next
            MyBase.OnKeyDown(e)
        End Sub

        Public Property ControlID() As String Implements IKsControlHandler.ControlID
            Get
                Return mStrCtrlID
            End Get
            Set(ByVal Value As String)
                mStrCtrlID = "" & Value
            End Set
        End Property

        Public Property ControlTabState() As KsCtrlTabStates Implements IKsControlHandler.ControlTabState
            Get
                Return mEnmTabState
            End Get
            Set(ByVal Value As KsCtrlTabStates)
                mEnmTabState = Value
            End Set
        End Property

        Public Event NextControl As NextControlEventHander Implements IKsControlHandler.NextControl

        Public Property NextControlKeys() As Windows.Forms.Keys() Implements IKsControlHandler.NextControlKeys
            Get
                Return mNextKey
            End Get
            Set(ByVal Value As Windows.Forms.Keys())
                If (Value Is Nothing) Then
                    mNextKey = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Right}
                Else
                    mNextKey = Value
                End If
            End Set
        End Property

        Public Property PrevControlKeys() As Windows.Forms.Keys() Implements IKsControlHandler.PrevControlKeys
            Get
                Return mPrevKey
            End Get
            Set(ByVal Value As Windows.Forms.Keys())
                If (Value Is Nothing) Then
                    mPrevKey = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Left}
                Else
                    mPrevKey = Value
                End If
            End Set
        End Property

        Public Sub ProcessNextKey(ByVal e As NextControlEventArgs) Implements IKsControlHandler.ProcessNextKey
        End Sub

    End Class

End Namespace
