Option Explicit On
Option Strict On

Imports System.IO
Imports ObleZa.Common.Json

Namespace Logging.Server
''' <summary>
''' Klasse repräsentiert einen Protokoll-Eintrag aus einer Protokoll-Datei in Memory
''' </summary>
Public Class KsSvrLogInfoItem

#Region "Felder"
    Private _ProtAddress As Long                    ' Position des Eintrags in der Protokocll-Datei
    Private _MyIdx As Long = -1                     ' Index des Eintrags in der Index-Datei
    Private _FileName As String = String.Empty      ' Name der Datei
    Private _Date As DateTime                       ' Datestempel des Eintrags, immer UTC
    Private _Typ As String = String.Empty          ' Typ des Eintrags 'TRC' 'ERR'
    Private _Source As String = String.Empty       ' Quelle, Modulname, usw.
    Private _Msg As String = String.Empty          ' Mitteilung
    Private _RemEp As String = String.Empty        ' Enpoint des Kommunikationspartners
    Private _LocEp As String = String.Empty        ' Eigener Enpoint
#End Region

#Region ".NET PROPERTIES"
    ''' <summary>
    ''' Liefert den Datestempel des Eintrags UTC
    ''' </summary>
    Public ReadOnly Property DateUTC() As DateTime
        Get
            Return Me._Date
        End Get
    End Property

    ''' <summary>
    ''' Liefert den Datestempel des Eintrags LOC
    ''' </summary>
    Public ReadOnly Property DateLOCAL() As DateTime
        Get
            Return Me._Date.ToLocalTime
        End Get
    End Property

    ''' <summary>
    ''' Liefert den Typ des Eintrags
    ''' </summary>
    Public ReadOnly Property Type() As String
        Get
            Return Me._Typ
        End Get
    End Property

    ''' <summary>
    ''' Liefert die Quelle des Eintrags
    ''' </summary>
    Public ReadOnly Property Source() As String
        Get
            Return Me._Source
        End Get
    End Property

    ''' <summary>
    ''' Liefert die Mitteilung des Eintrags
    ''' </summary>
    Public ReadOnly Property Message() As String
        Get
            Return Me._Msg
        End Get
    End Property

    ''' <summary>
    ''' Liefert den Endepunkt-String der Kommunikationsgegenstelle
    ''' </summary>
    Public ReadOnly Property RemoteEP() As String
        Get
            Return Me._RemEp
        End Get
    End Property

    ''' <summary>
    ''' Liefert den Endepunkt-String des eigenen Endepunkts
    ''' </summary>
    Public ReadOnly Property LocalEP() As String
        Get
            Return Me._LocEp
        End Get
    End Property

#End Region

#Region ".NET METHODS"
    ''' <summary>
    ''' Mögliche Strings als Ergebnis von ToString()
    ''' </summary>
    Public Enum StringItems As Integer
        Normal = 0          ' Normologe ToString()-Funktion
        DateUTC1            ' Nur Datum, UTC ExtraShort dd/MM/yyyy HH:mm:ss.fff, 23 Zeichen
        DateUTC2            ' Nur Datum, UTC Short     dd/MM/ HH:mm:ss.ff, 18 Zeichen
        DateUTC3            ' Nur Datum, UTC Long      dd/MM/yyyy HH:mm:ss, 19 Zeichen
        DateUTC4            ' Nur Datum, UTC ExtraLong dd/MM/ HH:mm:ss, 15 Zeichen
        DateLOC1            ' Nur Datum, LOC ExtraShort dd/MM/yyyy HH:mm:ss.fff, 23 Zeichen
        DateLOC2            ' Nur Datum, LOC Short     dd/MM/ HH:mm:ss.ff, 18 Zeichen
        DateLOC3            ' Nur Datum, LOC Long      dd/MM/yyyy HH:mm:ss, 19 Zeichen
        DateLOC4            ' Nur Datum, LOC ExtraLong dd/MM/ HH:mm:ss, 15 Zeichen
        Type                ' Nur Typ des Eintrags
        Source              ' Nur Quelle des Eintrags
        Message             ' Nur Mitteilung des Eintrags
        RemEndPoint         ' Nur Endpunkt-String des Kommunikations-Partners
        LocEndPoint         ' Nur Endpunkt-String des eigenen Endpunkts
        Address = 20        ' Adresse des Eintrags in der Protokoll-Datei
        KeyIndex            ' Index des Eintrags in der Index-Datei
        ToURLparams = 30    ' Minimalinfo als URL-Parameter
    End Enum

    ''' <summary>
    ''' Liefert einen String, abhängig von "Data"-Parameter. "MaxLen" gibt die maximale 
    ''' Stringlänge vor. Bei "MaxLen" = 0 oder negativ gibt es keine Beschränkung.
    ''' </summary>
    Public Function ToString(ByVal Data As StringItems, ByVal MaxLen As Int32) As String
        Try
            ToString = String.Empty
            ' Limits of 1 or 2 are raised to 3, so Substring(0, MaxLen - 3) below never gets a
            ' negative length.
            If MaxLen < 0 Then
                MaxLen = 0
            ElseIf MaxLen > 0 And MaxLen < 3 Then
                MaxLen = 3
            End If
            Select Case Data
                ' Dates, numbers, Normal and URL parameters set MaxLen to 0 and are never
                ' shortened; only type, source, message and endpoints can be.
                Case StringItems.Address
                    MaxLen = 0
                    ToString = Me._ProtAddress.ToString
                Case StringItems.DateLOC1
                    MaxLen = 0
                    ' With no culture given, "/" and ":" become the current culture's separators,
                    ' so the output may differ from the invariant "dd/MM/yyyy" text parsed in
                    ' FromStream.
                    ToString = Me.DateLOCAL.ToString("dd/MM/yyyy HH:mm:ss.fff")
                Case StringItems.DateLOC2
                    MaxLen = 0
                    ToString = Me.DateLOCAL.ToString("dd/MM/ HH:mm:ss.ff")
                Case StringItems.DateLOC3
                    MaxLen = 0
                    ToString = Me.DateLOCAL.ToString("dd/MM/yyyy HH:mm:ss")
                Case StringItems.DateLOC4
                    MaxLen = 0
                    ToString = Me.DateLOCAL.ToString("dd/MM/ HH:mm:ss")
                Case StringItems.DateUTC1
                    MaxLen = 0
                    ToString = Me._Date.ToString("dd/MM/yyyy HH:mm:ss.fff")
                Case StringItems.DateUTC2
                    MaxLen = 0
                    ToString = Me._Date.ToString("dd/MM/ HH:mm:ss.ff")
                Case StringItems.DateUTC3
                    MaxLen = 0
                    ToString = Me._Date.ToString("dd/MM/yyyy HH:mm:ss")
                Case StringItems.DateUTC4
                    MaxLen = 0
                    ToString = Me._Date.ToString("dd/MM/ HH:mm:ss")
                Case StringItems.KeyIndex
                    MaxLen = 0
                    ToString = Me._MyIdx.ToString
                Case StringItems.LocEndPoint
                    ToString = Me._LocEp
                Case StringItems.Message
                    ToString = Me._Msg
                Case StringItems.Normal
                    MaxLen = 0
                    ' Object.ToString returns the full type name.
                    ToString = MyBase.ToString
                Case StringItems.RemEndPoint
                    ToString = Me._RemEp
                Case StringItems.Source
                    ToString = Me._Source
                Case StringItems.ToURLparams
                    MaxLen = 0
                    ToString = "FILE=" & System.Uri.EscapeDataString(Me._FileName) & "&IDX=" & Me._MyIdx.ToString & "&ADR=" & Me._ProtAddress.ToString
                Case StringItems.Type
                    ToString = Me._Typ
            End Select
            ' For example, MaxLen 10 and a 25-character message give its first 7 characters plus
            ' "...", 10 in all. A Data value with no Case returns an empty string.
            If MaxLen > 0 And ToString.Length > MaxLen Then
                ToString = ToString.Substring(0, MaxLen - 3) & "..."
            End If
        Catch ex As Exception
            ToString = ""
        End Try
        Return ToString
    End Function

    ''' <summary>
    ''' Gibt den Platz des Eintrags in der Protokoll-Datei zurück.
    ''' </summary>
    Public ReadOnly Property ProtocollAddress() As Long
        Get
            Return Me._ProtAddress
        End Get
    End Property

    ''' <summary>
    ''' Gibt den Platz des Eintrags in der Index-Datei zurück.
    ''' </summary>
    Public ReadOnly Property KeyIndex() As Long
        Get
            Return Me._MyIdx
        End Get
    End Property

    ''' <summary>
    ''' Gibt den Pfad-Dateinamen der Datei zurück
    ''' </summary>
    Public ReadOnly Property FileName() As String
        Get
            Return Me._FileName
        End Get
    End Property

    ''' <summary>
    ''' Füllt den Eintrag abhängig vom Index-Eintrag 
    ''' </summary>
    Public Function FromStream(ByRef FS As FileStream, ByVal Index As KsSvrLogIndexItem) As Boolean
        Dim TR As StreamReader = Nothing
        Try
            FromStream = True
            If FS Is Nothing Then
                FromStream = False
                Exit Function
            End If
            If Not FS.CanRead Then
                FromStream = False
                Exit Function
            End If
            If Index Is Nothing Then
                FromStream = False
                Exit Function
            End If
            ' An address of -1, as set by FromLine, passes this check, but setting Position to it
            ' throws and the Catch returns False.
            If Index.ProtocollAddress >= FS.Length Then
                FromStream = False
                Exit Function
            End If
            ' Lesen
            FS.Position = Index.ProtocollAddress
            ' The reader buffers ahead, so afterwards FS.Position lies past the line read, and
            ' callers must set Position again. Disposing the reader would also close FS, which
            ' belongs to the caller, so the Finally only drops the reference.
            TR = New StreamReader(FS, New System.Text.UTF8Encoding)
            Dim Line As String = TR.ReadLine

            ' An empty line or end of file returns False before any field changes.
            If String.IsNullOrEmpty(Line) Then
                FromStream = False
                Exit Function
            End If
            ' Fields are not cleared first. A reused instance keeps source and endpoints from an
            ' earlier call wherever this line doesn't overwrite them, and fields set before a
            ' later exception keep their new values.
            Me._FileName = Index.FileName
            Me._MyIdx = Index.MyIndex
            ' Fixed columns: the type is at 15, the flag at 21, the 23-character date at 27, the
            ' payload kind at 53 and the payload from 59. Lines shorter than 56 characters throw
            ' here and return False.
            Me._Typ = Line.Substring(15, 3)
            Dim Flag As String = Line.Substring(21, 3)
            Dim StrDate As String = Line.Substring(27, 23)
            Dim Art As String = Line.Substring(53, 3)
            Dim StrPayload As String = String.Empty
            Try
                ' A line of exactly 59 characters gives an empty payload; lines of 56 to 58 throw
                ' and fall back to empty.
                StrPayload = Line.Substring(59)
            Catch ex As Exception
                StrPayload = String.Empty
            End Try
            ' Date
            Dim InvCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture
            ' The date rule matches KsSvrLogIndexItem.FromLine: the UTC branch keeps kind
            ' Unspecified, and the other branch converts from local time.
            If Flag = "UTC" Then
                ' Datum von String nach DateTime wandeln
                Me._Date = DateTime.ParseExact(StrDate, "dd/MM/yyyy HH:mm:ss.fff", InvCulture)
            Else
                ' Lokales Datum in UTC wandeln
                Me._Date = DateTime.ParseExact(StrDate, "dd/MM/yyyy HH:mm:ss.fff", InvCulture).ToUniversalTime
            End If
            ' "UTF" keeps the payload as raw text and "JSN" is parsed; any other kind leaves
            ' message, source and endpoints untouched.
            If Art = "UTF" Then
                Me._Msg = StrPayload
            ElseIf Art = "JSN" Then
                ' Keys are tried in this order and the first one reported found wins, so each line
                ' fills at most one message and one source.
                Dim StrMsgGrps() As String = {"TrcMessage", "ErrMessage", "WrnMessage", "CnnMessage"}
                Dim StrSrcGrps() As String = {"TrcSource", "ErrSource", "WrnSource", "CnnSource", "DtaSource"}
                Dim JsnObj As New KsJsnObject
                ' If the payload does not parse as JSON, nothing is taken from it and the
                ' placeholders below apply.
                If JsnObj.FromJson(StrPayload) Then
                    Dim Hdl As New KsJsnObjHandler
                    With Hdl
                        ' Endpoints
                        .GetValOfObjString(JsnObj, "RemAddr", Me._RemEp)
                        .GetValOfObjString(JsnObj, "LocAddr", Me._LocEp)
                        ' Message
                        For Each ActPath As String In StrMsgGrps
                            If .GetValOfObjString(JsnObj, ActPath, Me._Msg) Then
                                Exit For
                            End If
                        Next
                        ' Source
                        For Each ActPath As String In StrSrcGrps
                            If .GetValOfObjString(JsnObj, ActPath, Me._Source) Then
                                Exit For
                            End If
                        Next
                    End With
                End If
            End If
            ' "./." marks a missing value, so these four fields are never empty after a successful
            ' read; a message that really is empty also shows as "./.".
            If String.IsNullOrEmpty(_Msg) Then
                _Msg = "./."
            End If
            If String.IsNullOrEmpty(_Source) Then
                _Source = "./."
            End If
            If String.IsNullOrEmpty(_RemEp) Then
                _RemEp = "./."
            End If
            If String.IsNullOrEmpty(_LocEp) Then
                _LocEp = "./."
            End If
        Catch ex As Exception
            FromStream = False
        Finally
            If TR IsNot Nothing Then
                TR = Nothing
            End If
        End Try
    End Function

#End Region

End Class
End Namespace
