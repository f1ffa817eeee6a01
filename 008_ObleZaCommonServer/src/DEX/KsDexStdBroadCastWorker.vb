' Hands each broadcast request to the Broadcaster of the given control channel. It reports success
' when the channel has no Broadcaster, and otherwise passes on the result of queuing; any
' exception is written as a trace entry and returns False.
Namespace DEX
    Public Class KsDexStdBroadCastWorker
        Implements IKsDexBroadCastWorker

#Region " Declares -------------------------------------------------------------------------------------------------- "
        Private _Logger As New KsDexLogWrapper
#End Region

#Region " Public Interface --------------------------------------------------------------------------------------------- "
        Public Function HandleBroadCast(ByVal Request As KsDexRequest, ByVal Conn As KsDexControlChannel) As Boolean Implements IKsDexBroadCastWorker.HandleBroadCast
            Try
                HandleBroadCast = True
                With Conn
                    ' A channel without a Broadcaster counts as delivered, because the result
                    ' keeps the True set on the line before.
                    If Not .Broadcaster Is Nothing Then HandleBroadCast = .Broadcaster.AddRequest(Request)
                End With
            Catch ExD As Exception
                _Logger.AddTraceEntry("Standard Broadcast-Worker has exception: " & ExD.Message)
                Return False
            End Try
        End Function

        Public WriteOnly Property Logger() As IKsDexLogger Implements IKsDexBroadCastWorker.Logger
            Set(ByVal value As IKsDexLogger)
                _Logger.Logger = value
            End Set
        End Property
#End Region

    End Class
End Namespace
