Imports ObleZa.Net.ProgAcc

''' <summary>
''' Stellt die Delegate-Signatur für die Rückgabe eines Ergebnisses dar.
''' </summary>
''' <param name="Sender">Der Sender des Events.</param>
''' <param name="Result">Das Ergebnis.</param>
Public Delegate Sub KsHttpAppClnt2ResultHandler(ByVal Sender As Object, ByVal Result As KsRemRespObj)

''' <summary>
''' Stellt die Delegate-Signatur für das Empfangs-Event eines HTTP-Clients dar.
''' </summary>
''' <param name="Sender">Der Sender des Events.</param>
''' <param name="E">Die Event-Argumente.</param>
Public Delegate Sub KsHttpClientReceiveEvent(ByVal Sender As Object, ByRef E As KsHttpClientInfoEventArgs)
