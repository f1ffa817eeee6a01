' Handler notification modes: running free, notify only, or time plus notify.
Imports System
Imports ObleZa.Common20.Data
Namespace Transport
Public Enum KsTrnspHandlerNotifyMode
    RunFree = 0
    UseMpxNotifyOnly = 1
    UseTimeAndMpxNotify = 2
End Enum
End Namespace
