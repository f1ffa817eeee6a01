' Server log context codes for trace, traffic and data log, with unknown at 0.
Imports Microsoft.VisualBasic
Imports System

Namespace Logging.Server
Public Enum KsSvrLogContext
    Unknown = 0
    Trace = 1
    Trafic = 2
    DataLog = 3
End Enum
End Namespace
