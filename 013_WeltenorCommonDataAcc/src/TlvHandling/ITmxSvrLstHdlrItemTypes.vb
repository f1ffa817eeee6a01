Imports System

Namespace TlvHandling

    ''' <summary>
    ''' Interface für eine Klasse, welche als Listenelementtyp zur Deserialisierung einer TLV-Liste bezogen auf eine Childliste verwendet wird
    ''' </summary>
    ''' <remarks></remarks>
    Public Interface ITmxSvrLstHdlrItemTypes

        ''' <summary>
        ''' Supplies the string key of this child-list item.
        ''' </summary>
        Function getKey() As String

    End Interface

End Namespace
