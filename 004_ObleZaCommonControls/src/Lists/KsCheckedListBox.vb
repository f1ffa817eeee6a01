' Turns configurable keys in a checked list box into navigation requests. OnKeyDown compares each
' pressed key with the forward array and then the backward array, and on a match raises
' NextControl with a direction flag instead of letting the list handle the key. All other keys
' fall through to the normal CheckedListBox handling. The control ID and tab state are plain
' stored values for whoever listens to NextControl, and setting either key property to Nothing
' restores its default array.
Namespace Lists

    Public Class KsCheckedListBox

        Inherits System.Windows.Forms.CheckedListBox
        Implements IKsControlHandler

        ''' <summary>
        ''' Defaults: Enter or Right moves forward and Left moves back, while Up and Down are not
        ''' listed and still move within the list.
        ''' </summary>
        Private mNextKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Enter, Windows.Forms.Keys.Right}
        Private mPrevKey() As System.Windows.Forms.Keys = New System.Windows.Forms.Keys() {Windows.Forms.Keys.Left}
        Private mStrCtrlID As String = ""
        Private mEnmTabState As KsCtrlTabStates = KsCtrlTabStates.MiddleElement

        Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)

            Dim ChkKey As Windows.Forms.Keys

            ' Take QuickKeys for () into account.
            For Each ChkKey In mNextKey
                ' Forward keys are checked first, so a key present in both arrays always moves
                ' forward; an empty array matches no key.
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

            ' Reached only by keys in neither array, and only these keys raise the KeyDown event
            ' and get the normal list behaviour.
            MyBase.OnKeyDown(e)

        End Sub


#Region "Implementation of IKsControlHandler"

        Public Property ControlID() As String Implements IKsControlHandler.ControlID
            Set(ByVal Value As String)
                ' Concatenating with an empty string turns Nothing into "", so the getter never
                ' returns Nothing.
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
                ' Any array other than Nothing is kept as given, not copied, so later changes to
                ' the caller's array change the active keys.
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
