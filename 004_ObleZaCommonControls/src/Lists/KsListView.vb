' Lets a list view hand focus navigation to whoever listens to NextControl. Each KeyDown is
' compared with the forward keys and then the backward keys. The first match raises NextControl,
' forward or backward, marks the key handled and returns before the base ListView sees it. The key
' arrays, control ID and tab state are simple stored values, and a Nothing key array falls back to
' its default.
Namespace Lists

    Public Class KsListView

        Inherits System.Windows.Forms.ListView
        Implements IKsControlHandler

        ''' <summary>
        ''' Defaults: Enter and Right go forward and Left goes back, so Left and Right no longer
        ''' reach the list view while Up and Down still do.
        ''' </summary>
        Private mNextKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Right}
        Private mPrevKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Left}
        Private mStrCtrlID As String = ""
        Private mEnmTabState As KsCtrlTabStates = KsCtrlTabStates.MiddleElement

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Dim ChkKey As Windows.Forms.Keys

            ' Take QuickKeys for () into account.
            For Each ChkKey In mNextKey
                ' An empty forward or backward array matches no key, leaving those keys to the
                ' list view.
                If (ChkKey = e.KeyCode) Then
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

            ' Only keys found in neither array get here, so only they raise the KeyDown event.
            MyBase.OnKeyDown(e)

        End Sub


#Region "Implementation of IKsControlHandler"

        Public Property ControlID() As String Implements IKsControlHandler.ControlID
            Set(ByVal Value As String)
                ' "" & Value turns Nothing into an empty string, so ControlID never returns
                ' Nothing.
                mStrCtrlID = "" & Value
            End Set
            Get
                ControlID = mStrCtrlID
            End Get
        End Property

        Public Property ControlTabState() As ObleZa.Common.Controls.KsCtrlTabStates Implements ObleZa.Common.Controls.IKsControlHandler.ControlTabState
            Get
                ControlTabState = mEnmTabState
            End Get
            Set(ByVal Value As ObleZa.Common.Controls.KsCtrlTabStates)
                mEnmTabState = Value
            End Set
        End Property

        Public Event NextControl As NextControlEventHander Implements IKsControlHandler.NextControl

        Public Property NextControlKeys() As Windows.Forms.Keys() _
            Implements ObleZa.Common.Controls.IKsControlHandler.NextControlKeys
            Get
                Return mNextKey
            End Get
            Set(ByVal Value As Windows.Forms.Keys())
                ' Nothing restores Enter and Right; any other array is stored by reference, not
                ' copied.
                If (Value Is Nothing) Then
                    mNextKey = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Right}
                Else
                    mNextKey = Value
                End If
            End Set
        End Property

        Public Property PrevControlKeys() As Windows.Forms.Keys() _
            Implements ObleZa.Common.Controls.IKsControlHandler.PrevControlKeys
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

#End Region


    End Class

End Namespace
