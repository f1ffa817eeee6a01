Namespace DEX2

    ''' <summary>
    ''' Values are explicit, so keep them fixed when adding commands.
    ''' </summary>
    Public Enum KxDx2ClientCmds

        CloseConnection = 0
        IsAlive = 1
        OpenConnection = 2
        PollData = 3
        Request = 4
        TaskAbort = 5
        TaskState = 6
        UserCheck = 7
        ''' <summary>Other names of the commands above, as callers write them.</summary>
        Connclose = CloseConnection
        ConnOpen = OpenConnection
        Poll = PollData
        TaskStates = TaskState
        UsrChk = UserCheck

    End Enum

End Namespace
