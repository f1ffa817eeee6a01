' Server log progress handler type; its args are passed ByRef, so a handler may replace them.
Imports System
Imports ObleZa.Common20.Data

Namespace Logging.Server
Public Delegate Sub KsSvrLogPrgrsEvtHandler(ByVal Sender As Object, ByRef e As KsSvrLogProgrEventArgs)


#Region " EventArgs for Progress "

#End Region
End Namespace
