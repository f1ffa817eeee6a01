' Handler result codes: 1 to 5 pick the next handler, 100 and 101 requeue or remove the container,
' and -1 marks an internal error.
Imports System
Imports ObleZa.Common20.Data
Namespace Transport
Public Enum KsTrnspContainerActions
    InternalError = -1
    NoAction = 0
    CallHandler = 1
    CallTimeOutHandler = 2
    CallMiscHandler = 3
    CallErrorHandler = 4
    CallUnknownHandler = 5
    RequeueContainer = 100
    RemoveContainer = 101
    '102 - 199 reserved for internal codes
End Enum
End Namespace
