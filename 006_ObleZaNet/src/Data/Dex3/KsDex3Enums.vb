Namespace Data.Dex3

    ''' <summary>
    ''' Gibt das Ergebnis einer Datenverarbeitung an.
    ''' </summary>
    Public Enum KsDx3DataHandleResults

        ''' <summary>
        ''' Negative values are failures, zero is success and positive values are end states. The
        ''' value 1 is not assigned.
        ''' </summary>
        SocketErr = -3
        FormatErr = -2
        [Error] = -1
        OK = 0
        Complete = 2
        Aborted = 3
        ' The names the DEX3 client reads these results by: a socket failure, a format or length
        ' failure, an internal failure and a full package. EndTrnspOK ends a read that found no
        ' further data before the package was complete.
        EndTrnspError = SocketErr
        EndTrnspFmtLenErr = FormatErr
        EndTrnspFrmtErr = [Error]
        HasFullPackage = Complete
        EndTrnspOK = 4

    End Enum

    ''' <summary>
    ''' Gibt die Art der Verschlüsselung eines Paketes an.
    ''' </summary>
    Public Enum KsDx3PackageCryptType

        NotCrypted = 0
        RijndaelKS = 1
        AppSpec = 999

    End Enum

    ''' <summary>
    ''' Gibt die Art des Hash-Wertes eines Paketes an.
    ''' </summary>
    Public Enum KsDx3PackageHashType

        NoHash = 0
        SHA1 = 1
        SHA256 = 2
        SHA384 = 3
        SHA512 = 4
        AppSpec = 999

    End Enum

    ''' <summary>
    ''' Gibt die Art eines Paketes an.
    ''' </summary>
    Public Enum KsDx3PackageTypes

        Unknown = 0
        Connect = 1
        ConnectResp = 2
        Ping = 3
        PingResp = 4
        RequestClt = 5
        ResponseClt = 6
        RequestSvr = 7
        ResponseSvr = 8
        ProgressSvr = 9
        ProgressClt = 10
        InfoSvr = 11
        InfoClt = 12
        ProcReadySvr = 13
        ProcReadyClt = 14
        CloseSvr = 15
        CloseClt = 16
        CloseConn = 17
        SignIn = 18
        SignInResp = 19
        ConfirmSvr = 20
        ConfirmClt = 21
        AbortSvr = 22
        AbortClt = 23
        ''' <summary>
        ''' The error types use 998 and 999 rather than continuing the sequence after 23.
        ''' </summary>
        ErrorSvr = 998
        ErrorClt = 999

    End Enum

    ''' <summary>
    ''' Kennzeichnungen einer Transmission.
    ''' </summary>
    <Flags()>
    Public Enum KsDx3TransmissionFlags

        ''' <summary>
        ''' Each member is a single bit, so members combine with Or and are tested with And. The
        ''' bits between 4 and 1024, and between 1048576 and 134217728, are unused.
        ''' </summary>
        IsStream = 1
        IsPing = 2
        IsConnInfo = 4
        IsAnswer = 1024
        IsCompelte = 2048
        HasTransID = 4096
        HasHash = 8192
        HasCryption = 16384
        HasAnswer = 32768
        HasProgress = 65536
        HasContentType = 131072
        HasHostData = 262144
        HasAgentInfo = 524288
        HasAuthData = 1048576
        HasUsrDefHeader = 134217728

    End Enum

    ''' <summary>
    ''' Gibt den Zustand des Empfangs eines Paketes an.
    ''' </summary>
    Public Enum PackReceiveState

        NoStateSet = 0
        NoData = 1
        NotPossible = 2
        Receiving = 3
        Complete = 4
        Aborted = 5
        ''' <summary>
        ''' Values from 100 up are error states, kept apart from the regular states 0 to 5.
        ''' </summary>
        PackError = 100
        RecvError = 101
        RecvFrmtError = 102

    End Enum

End Namespace
