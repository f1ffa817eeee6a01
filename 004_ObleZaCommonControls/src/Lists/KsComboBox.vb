' Turns configurable keys in a combo box into navigation requests instead of normal key handling.
' OnKeyDown looks for the pressed key first in the forward array and then in the backward array.
' On a match it raises NextControl with a direction flag, marks the key handled and stops, so only
' unmatched keys go on to the ComboBox. The control ID and tab state are stored as given for
' whoever handles NextControl, and assigning Nothing to either key property restores its default
' array.
Namespace Lists

    Public Class KsComboBox

        Inherits System.Windows.Forms.ComboBox
        Implements IKsControlHandler

        ''' <summary>
        ''' By default Enter or Right asks for the next control and Left for the previous one; Up
        ''' and Down are not listed and reach the combo box as usual.
        ''' </summary>
        Private mNextKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Right}
        Private mPrevKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Left}
        Private mStrCtrlID As String = ""
        Private mEnmTabState As KsCtrlTabStates = KsCtrlTabStates.MiddleElement

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Dim ChkKey As Windows.Forms.Keys

            ' Take QuickKeys for () into account.
            For Each ChkKey In mNextKey
                ' Because the forward array is searched first, a key listed in both arrays moves
                ' forward.
                If (ChkKey = e.KeyCode) Then
                    e.Handled = True
                    ' The parameterless NextControlEventArgs means forward, while the backward
                    ' match below passes False.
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


#Region "Implementation of IKsControlHandler"

        Public Property ControlID() As String Implements IKsControlHandler.ControlID
            Set(ByVal Value As String)
                ' "" & Value stores Nothing as an empty ID.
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
