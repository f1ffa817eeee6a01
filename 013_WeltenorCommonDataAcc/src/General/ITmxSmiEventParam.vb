' Declares the handler signatures for the data-access events, including those ITmxDataAcc raises
' for progress, connection state, messages, user action prompts and exceptions.
#Region " Options "
Option Strict On
Option Explicit On
Option Infer On
#End Region

#Region " Imports "

Imports Weltenor.Common.Interfaces.Utils
Imports Weltenor.Common.Interfaces
#End Region

#Region " Weltenor.TmxDataAcc.General-Namespace "

Namespace General

#End Region

    ''' <summary>
    ''' Every handler here takes e ByRef, so a handler may replace the argument object itself, and
    ''' the raiser then sees the new instance after the call returns.
    ''' </summary>
    <TmxCodeInfo("Max Mustermann", "2009-11-14", "1.0.0")> _
    Public Delegate Sub TmxDataAccBaseEventHandler(ByVal sender As Object, ByRef e As TmxDataAccBaseEventArgs)

    <Serializable()> _
    <TmxCodeInfo("Max Mustermann", "2009-11-14", "1.0.0")> _
    Public Delegate Sub TmxDataAccConnStateChangeEventHandler(ByVal sender As Object, ByRef e As TmxDataAccConnStateChangeEventArgs)

    Public Delegate Sub TmxDataAccEcceptionEventHandler(ByVal sender As Object, ByRef e As TmxDataAccExceptionEventArgs)

    <TmxCodeInfo("Max Mustermann", "2009-11-14", "1.0.0")> _
    Public Delegate Sub TmxDataAccMessageEventHandler(ByVal sender As Object, ByRef e As TmxDataAccMessageEventArgs)

    <TmxCodeInfo("Max Mustermann", "2009-11-14", "1.0.0")> _
    Public Delegate Sub TmxDataAccMsgBoxEventHandler(ByVal sender As Object, ByRef e As TmxDataAccMsgBoxEventArgs)

    <TmxCodeInfo("Max Mustermann", "2009-11-14", "1.0.0")> _
    Public Delegate Sub TmxDataAccProgressEventHandler(ByVal sender As Object, ByRef e As TmxDataAccProgressEventArgs)


End Namespace
