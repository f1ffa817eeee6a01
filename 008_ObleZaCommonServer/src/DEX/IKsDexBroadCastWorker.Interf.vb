' Contract for handling one broadcast request over a control channel, with logger injection.
Namespace DEX
    Public Interface IKsDexBroadCastWorker
        Function HandleBroadCast(ByVal Request As KsDexRequest, ByVal Conn As KsDexControlChannel) As Boolean
        WriteOnly Property Logger As IKsDexLogger
    End Interface
End Namespace
