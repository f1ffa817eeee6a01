Namespace DEX

    ''' <summary>
    ''' Event parameter for a request to attach to a control channel
    ''' </summary>
    Public Class KsDexAttachToControlChannelEventArgs
        Inherits EventArgs

        Private _ConnIdToAttach As String = String.Empty
        Private _Connect As Boolean = False
        ''' <summary>
        ''' Starts at zero, so the request is allowed unless a handler sets a non-zero value.
        ''' </summary>
        Private _RetCode As Integer

        ''' <summary>
        ''' Both values are fixed here and exposed read-only, so handlers can change only
        ''' ReturnCode.
        ''' </summary>
        Sub New(ByVal ConnIDToAttach As String, ByVal IsConn As Boolean)
            ' Passing Nothing overwrites the String.Empty default, so ConnIdToAttachTo can return
            ' Nothing.
            _ConnIdToAttach = ConnIDToAttach
            _Connect = IsConn
        End Sub

        ''' <summary>
        ''' ID of the control channel of the down connection.
        ''' </summary>
        Public ReadOnly Property ConnIdToAttachTo() As String
            Get
                Return _ConnIdToAttach
            End Get
        End Property

        ''' <summary>
        ''' Is there a down connection.
        ''' </summary>
        Public ReadOnly Property IsConnect() As Boolean
            Get
                Return _Connect
            End Get
        End Property

        ''' <summary>
        ''' Return a non-zero value to deny access.
        ''' </summary>
        Public Property ReturnCode() As Integer
            Get
                Return _RetCode
            End Get
            Set(ByVal vRc As Integer)
                _RetCode = vRc
            End Set
        End Property

    End Class

End Namespace
