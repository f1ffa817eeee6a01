Option Strict On
Option Explicit On 
Option Infer On
Imports Weltenor.Common.Tools


''' <summary>
''' Das Blubbler-Objekte für client-seitige Events.
''' </summary>
<QuavitoCodeInfoAttribute("Jan Beispiel", "2009-11-24", "0.1.0")> _
Public Class QuavitoBaseEventBlubbler

#Region " Die Datenelemente und Events "

    ''' <summary>
    ''' Allgemeines Event
    ''' </summary>
    Public Event QuavitoDataAccBaseEvent As General.TmxDataAccBaseEventHandler

    ''' <summary>
    ''' Rückmeldung des AckTimeOut-Wertes (hier: long-time-wait).
    ''' </summary>
    Public Event QuavitoDataAccProgressEvent As General.TmxDataAccProgressEventHandler

    ''' <summary>
    ''' Allgemeines Message-Event (hier: für die normale Anwenderabfage).
    ''' </summary>
    Public Event QuavitoDataAccMessageEvent As General.TmxDataAccMessageEventHandler

    ''' <summary>
    ''' Allgemeines Message-Box-Event (hier: für exklusiv champirete Anwenderabfragen).
    ''' </summary>
    Public Event QuavitoDataAccMsgBoxEvent As General.TmxDataAccMsgBoxEventHandler

    ''' <summary>
    ''' Allgemeines Exception-Event (automatische Information des Clientes bei auftretenden Ausnahmen 
    ''' auf der Server-Seite).
    ''' </summary>
    Public Event QuavitoDataAccExceptionEvent As General.TmxDataAccEcceptionEventHandler

    ''' <summary>
    ''' Allgemeines Datenbank-Connection Status Event
    ''' </summary>
    Public Event QuavitoDataAccConnStateChangeEvent As General.TmxDataAccConnStateChangeEventHandler

#End Region ' " Die Datenelemente und Events " '

#Region " Die Event-Auslöser für den Client "

    ''' <summary>
    ''' Each RseEvt method raises its event synchronously on the caller's thread, in
    ''' subscription order. With no subscriber, RaiseEvent does nothing. If a handler throws,
    ''' the exception reaches the caller of this method, and later handlers do not run.
    ''' </summary>
    Public Sub RseEvtDataAccBase(ByRef Sender As Object, ByRef e As General.QuavitoDataAccBaseEventArgs)
        RaiseEvent QuavitoDataAccBaseEvent(Sender, e)
    End Sub

    ''' <summary>
    ''' Subscribers must return quickly, because the caller waits until every handler has
    ''' finished.
    ''' </summary>
    Public Sub RseEvtDataAccProgress(ByRef Sender As Object, ByRef e As General.QuavitoDataAccProgressEventArgs)
        RaiseEvent QuavitoDataAccProgressEvent(Sender, e)
    End Sub

    Public Sub RseEvtDataMessage(ByRef Sender As Object, ByRef e As General.QuavitoDataAccMessageEventArgs)
        RaiseEvent QuavitoDataAccMessageEvent(Sender, e)
    End Sub

    Public Sub RseEvtDataAccMsgBox(ByRef sender As Object, ByRef e As General.QuavitoDataAccMsgBoxEventArgs)
        RaiseEvent QuavitoDataAccMsgBoxEvent(sender, e)
    End Sub

    ''' <summary>
    ''' An exception thrown by a handler here reaches the code that is itself reporting an
    ''' exception.
    ''' </summary>
    Public Sub RseEvtDataAccException(ByRef sender As Object, ByRef e As General.QuavitoDataAccExceptionEventArgs)
        RaiseEvent QuavitoDataAccExceptionEvent(sender, e)
    End Sub

    ''' <summary>
    ''' Connection state changes arrive only through this call. This class does not watch any
    ''' connection itself.
    ''' </summary>
    Public Sub RseEvtDataAccConnChangeState(ByRef sender As Object, ByRef e As General.QuavitoDataAccConnStateChangeEventArgs)
        RaiseEvent QuavitoDataAccConnStateChangeEvent(sender, e)
    End Sub

#End Region ' " Die Event-Auslöser für den Client " '

End Class
