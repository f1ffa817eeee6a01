Imports Microsoft.VisualBasic
Imports System

Namespace Logging.Server
''' <summary>
''' Flags: single types are powers of two and combine with Or; the View members are ready-made
''' masks.
''' </summary>
<Flags()> _
Public Enum KsSvrLogItemTypes
    Unknown = 0
    [Error] = 2 ^ 0 'Exception, Fehlermeldung bei Programmlaufzeitfehler
    Warning = 2 ^ 1 'Warnung, nicht unbedingt Fehler
    Trafic = 2 ^ 2 'Kommunikations-Ein/-Ausgabe (Request/Response)
    Trace = 2 ^ 3 'Programmlaufverfolgung
    Connect = 2 ^ 4 'Connections zum Server
    Protocoll = 2 ^ 5 'Kommunikationsprotokoll
    Infos = 2 ^ 6 'Request+Response ohne Daten
    Data = 2 ^ 7 'nur Datenteil von Request und oder Response
    Times = 2 ^ 8 'Programm, Request, Response

    ViewCommon = &H7 'Error+Warning+Trafic
    ViewError = &H3 'Warning+Error
    ViewTrace = &H1B ' Error+Warning+Trace+Connect
    ''' <summary>
    ''' &amp;H17B leaves out Trafic (4) and Data (128).
    ''' </summary>
    ViewAllWithoutData = &H17B 'Error+Warning+Trace+Connect+Protocoll+Infos+Times
    ''' <summary>
    ''' &amp;HFFFFFFFF is -1 as an Integer, so every bit is set.
    ''' </summary>
    ViewAll = &HFFFFFFFF
End Enum
End Namespace
