' Event data holding the DEX request passed to its constructor and an integer return code, zero
' until a handler sets it through ReturnCode.
Namespace DEX

    Public Class KsDexWorkerRequestEventArgs

        Inherits System.EventArgs
        Private _Req As KsDexRequest
        Private _RetCode As Integer

        Public Sub New(ByVal Req As KsDexRequest)
            _Req = Req
        End Sub

        Public Property ReturnCode As Integer
            Get
                Return _RetCode
            End Get
            Set(value As Integer)
                _RetCode = value
            End Set
        End Property


    End Class

End Namespace
