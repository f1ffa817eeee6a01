' Two protocol log entries for the server log, one carrying a transferred data block and one
' carrying a timed task, each turned into JSON text and back. Both inherit from KsSvrLogEntryBase
' and set its DsType, EntryType and Format tags in every constructor. Both override GetDataString
' and SetDataString, which walk the same fixed list of JSON keys through KsJsnObjHandler and feed
' every handler result into one KsBoolFlag whose final value decides success. The data entry keeps
' its payload as raw bytes in a MemoryStream and exposes it only as Base64 text. The first payload
' assignment fills in any offset and length fields that are still unset.
Imports System.IO

Imports ObleZa.Common.Json


Namespace Logging.Server

    ''' <summary>
    ''' Log entry for one block of transferred data: connection addresses and protocol, a source
    ''' label, the direction, the block's offsets within the whole transfer, a type tag, a transfer
    ''' id and the payload bytes.
    ''' </summary>
    Public Class KsSvrLogEntryData
        Inherits KsSvrLogEntryBase

#Region "CONSTANTS"
        ''' <summary>
        ''' Key names written into and read from the JSON object; GetDataString and SetDataString
        ''' must use identical keys, so renaming one stops entries written under the old name from
        ''' being read.
        ''' </summary>
        Private Const cNmeConRem As String = "RemAddr"
        Private Const cNmeConLoc As String = "LocAddr"
        Private Const cNmeConPrt As String = "Protocoll"
        Private Const cNmeDtaVAL As String = "DATA"
        Private Const cNmeDtaSrc As String = "DtaSource"
        Private Const cNmeDtaStt As String = "DtaStart" 'Startpunkt der Daten
        Private Const cNmeDtaEnd As String = "DtaEnd" 'Endpunkt der Daten
        Private Const cNmeDtaLen As String = "DtaLength" 'Gesamtlänge der Übertragung
        Private Const cNmeDtaTyp As String = "DtaType" 'Datentyp der Daten
        Private Const cNmeDtaGID As String = "DtaGuid" 'Id dieser Datenübertragung
        Private Const cNmeDtaDir As String = "DtaDirection" 'Datenrichtung
#End Region

        Private _ConRem As String = String.Empty 'Client Addr
        Private _ConLoc As String = String.Empty 'Server Addr
        Private _ConPrt As String = String.Empty
        Private _Source As String = String.Empty
        ''' <summary>
        ''' Holds the decoded payload bytes; each DataPayload assignment replaces it rather than
        ''' clearing it, and it may be Nothing, which the DataPayload getter tolerates.
        ''' </summary>
        Private _DtaStrm As New MemoryStream()
        ''' <summary>
        ''' -1 marks the offset, end and total length as not yet known; the DataPayload setter only
        ''' fills fields still below zero, and the three property setters never store anything lower
        ''' than -1.
        ''' </summary>
        Private _DtaStrt As Long = -1L
        Private _DtaEnde As Long = -1L
        Private _DtaLeng As Long = -1L
        Private _DtaType As String = String.Empty
        Private _DtaGuid As String = String.Empty
        Private _DtaIsIn As Boolean = False
        ''' <summary>
        ''' Controls whether the payload travels in the JSON at all; see GetDataString and
        ''' SetDataString.
        ''' </summary>
        Private _DtaWithPayload As Boolean = True

#Region "CONSTRUCTOR"
        Public Sub New()
            MyBase.New()
            ' Tags this entry in the base class as a protocol entry of kind DAT in JSON format;
            ' every constructor sets the same three values.
            MyBase.DsType = "PROT"
            MyBase.EntryType = "DAT"
            MyBase.Format = "JSN"
        End Sub

        Public Sub New(ByVal DtaVal As String)
            MyBase.New()
            MyBase.DsType = "PROT"
            MyBase.EntryType = "DAT"
            MyBase.Format = "JSN"
            ' Runs while start, end and length are still -1, so all three are derived from the
            ' decoded bytes; for example, four bytes give length 4, start 0 and end 3.
            Me.DataPayload = DtaVal
        End Sub

        Public Sub New(ByVal xSource As String, ByVal DtaVal As String)
            MyBase.New()
            MyBase.DsType = "PROT"
            MyBase.EntryType = "DAT"
            MyBase.Format = "JSN"
            Me.DataPayload = DtaVal
            ' Source is assigned after the payload, so it plays no part in the derived offsets.
            Me.Source = xSource
        End Sub
#End Region

#Region "PROPERTIES"
        'Gibt die Adresse des Client als String zurück
        Public Property ConnAddrRem() As String
            Get
                Return _ConRem
            End Get
            Set(ByVal value As String)
                ' Concatenating with an empty string turns Nothing into an empty string before
                ' trimming, so the field is never Nothing; the other text setters use the same
                ' pattern.
                _ConRem = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt die Adresse des Servers als String zurück
        Public Property ConnAddrLoc() As String
            Get
                Return _ConLoc
            End Get
            Set(ByVal value As String)
                _ConLoc = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt die Protokoll des verwendeten Protokolls als String zurück
        Public Property ConnProt() As String
            Get
                Return _ConPrt
            End Get
            Set(ByVal value As String)
                _ConPrt = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt die zu übertragene Payload zurück bzw. setzt sie
        Public Property DataPayload() As String
            Get
                If _DtaStrm IsNot Nothing Then
                    ' Returns the whole stream content as Base64, whatever the stream's current
                    ' position; an empty stream gives an empty string.
                    Return Convert.ToBase64String(_DtaStrm.ToArray())
                Else
                    Return String.Empty
                End If
            End Get
            Set(ByVal value As String)
                ' The old stream is closed and disposed before a new one is created, with errors
                ' from either call ignored, so repeated assignments do not keep earlier buffers
                ' alive through this field.
                If _DtaStrm IsNot Nothing Then
                    Try
                        _DtaStrm.Close()
                    Catch ex As Exception
                    End Try
                    Try
                        _DtaStrm.Dispose()
                    Catch ex As Exception
                    End Try
                    _DtaStrm = Nothing
                End If
                Try
                    ' The new stream exists before decoding starts, so if decoding fails the catch
                    ' leaves an empty payload rather than the previous one.
                    _DtaStrm = New MemoryStream()
                    If Not String.IsNullOrEmpty(value) Then
                        ' Text that is not valid Base64 throws here; the empty catch below
                        ' swallows it, leaving the payload empty and the offset fields untouched.
                        Dim arrBytes() As Byte = Convert.FromBase64String(value)
                        ' Decoded blocks of 10 MiB (10,485,760 bytes) or more are dropped
                        ' silently, so the stream stays empty and the derived length becomes 0 if
                        ' it was not already set.
                        If arrBytes.Count() < (1024 * 1024 * 10) Then
                            _DtaStrm.Write(arrBytes, 0, arrBytes.Count())
                        End If
                    End If
                    ' Only fields that are still negative are filled, so values set earlier are
                    ' kept, including ones read from JSON before the payload in SetDataString; an
                    ' empty payload with all three unset yields length 0, start 0 and end -1.
                    If _DtaLeng < 0 Then _DtaLeng = _DtaStrm.Length()
                    If _DtaStrt < 0 Then _DtaStrt = 0
                    If _DtaEnde < 0 Then _DtaEnde = (_DtaStrm.Length() - 1)
                Catch ex As Exception
                End Try
            End Set
        End Property

        Public Property DataStart() As Long
            Get
                Return _DtaStrt
            End Get
            Set(ByVal value As Long)
                ' Anything below -1 is raised to -1, keeping -1 as the single unset marker;
                ' DataEnd and DataLengthTot do the same.
                If value < -1 Then value = -1
                _DtaStrt = value
            End Set
        End Property

        Public Property DataEnd() As Long
            Get
                Return _DtaEnde
            End Get
            Set(ByVal value As Long)
                If value < -1 Then value = -1
                _DtaEnde = value
            End Set
        End Property

        'Gibt ab bzw. setzt wann die gesamte Länge des verwendeten Datenkanals.
        Public Property DataLengthTot() As Long
            Get
                Return _DtaLeng
            End Get
            Set(ByVal value As Long)
                If value < -1 Then value = -1
                _DtaLeng = value
            End Set
        End Property

        Public Property DataType() As String
            Get
                Return _DtaType
            End Get
            Set(ByVal value As String)
                _DtaType = (String.Empty & value).Trim()
            End Set
        End Property

        Public Property DataGuid() As String
            Get
                Return _DtaGuid
            End Get
            Set(ByVal value As String)
                _DtaGuid = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt ab bzw. setzt die Datenrichtung der Übertragung
        Public Property DataIsInput() As Boolean
            Get
                Return _DtaIsIn
            End Get
            Set(ByVal value As Boolean)
                _DtaIsIn = value
            End Set
        End Property

        Public Property Source() As String
            Get
                Return _Source
            End Get
            Set(ByVal value As String)
                ' Unlike the other text setters, the source is not trimmed, only protected against
                ' Nothing.
                _Source = String.Empty & value
            End Set
        End Property

        ''' <summary>
        ''' When False, the serialized entry carries an empty DATA value and deserializing leaves
        ''' the payload empty; the flag is not itself written to JSON, so writer and reader must
        ''' agree on it.
        ''' </summary>
        Public Property SerialWithPayload() As Boolean
            Get
                Return _DtaWithPayload
            End Get
            Set(ByVal value As Boolean)
                _DtaWithPayload = value
            End Set
        End Property
#End Region

#Region "FUNCTIONS"
        ''' <summary>
        ''' Builds one JSON object from every field and returns its text, with IsOk reporting
        ''' success; any failure, including an exception, gives an empty string and IsOk False.
        ''' </summary>
        Protected Overrides Function GetDataString(ByRef IsOk As Boolean) As String
            Try
                IsOk = True
                Dim objJDat As New KsJsnObject()
                Dim objKBH As New KsJsnObjHandler()
                Dim bRes As New KsBoolFlag(True)
                ' Every handler result below is assigned to the same flag, and its final BoolVal
                ' decides whether the JSON is produced; how the individual results combine depends
                ' on KsBoolFlag with TriggerTrue set to False.
                bRes.TriggerTrue = False
                With objKBH
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeDtaSrc, Me._Source)
                    bRes.BoolVal = .SetValOfObjBool(objJDat, cNmeDtaDir, Me.DataIsInput)
                    bRes.BoolVal = .SetValOfObjInt64(objJDat, cNmeDtaStt, Me.DataStart)
                    bRes.BoolVal = .SetValOfObjInt64(objJDat, cNmeDtaEnd, Me.DataEnd)
                    bRes.BoolVal = .SetValOfObjInt64(objJDat, cNmeDtaLen, Me.DataLengthTot)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeDtaTyp, Me.DataType)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeDtaGID, Me.DataGuid)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeConLoc, Me._ConLoc)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeConRem, Me._ConRem)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeConPrt, Me._ConPrt)
                    If Me._DtaWithPayload Then
                        ' The getter Base64-encodes the stream, so the payload appears as Base64
                        ' text under the DATA key.
                        bRes.BoolVal = .SetValOfObjString(objJDat, cNmeDtaVAL, Me.DataPayload)
                    Else
                        bRes.BoolVal = .SetValOfObjString(objJDat, cNmeDtaVAL, String.Empty)
                    End If
                End With
                If bRes.BoolVal Then
                    IsOk = True
                    Dim strJSon As String = String.Empty
                    If objJDat.ToJson(strJSon, False) Then
                        IsOk = True
                        Return strJSon
                    Else
                        IsOk = False
                        Return String.Empty
                    End If
                Else
                    IsOk = False
                    Return String.Empty
                End If
            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Parses JSON text and copies each known key back into this entry, returning False if
        ''' parsing fails, if the collected handler results end up False, or on any exception;
        ''' fields read before a failure keep their new values.
        ''' </summary>
        Protected Overrides Function SetDataString(ByVal Data As String) As Boolean
            Try
                SetDataString = True
                'Daten Deserialisieren
                Dim objJDat As New KsJsnObject()
                'Daten Parsen
                If Not objJDat.FromJson(Data) Then
                    SetDataString = False
                    Exit Function
                End If
                Dim objKBH As New KsJsnObjHandler()
                Dim bRes As New KsBoolFlag(True)
                bRes.TriggerTrue = False
                With objKBH
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeDtaSrc, Me._Source)
                    ' Properties are passed here instead of fields; when the handler writes back
                    ' through a ByRef parameter, Visual Basic routes the value through the
                    ' property setter, so trimming and the -1 floor apply to values read from
                    ' JSON.
                    bRes.BoolVal = .GetValOfObjBool(objJDat, cNmeDtaDir, Me.DataIsInput)
                    bRes.BoolVal = .GetValOfObjInt64(objJDat, cNmeDtaStt, Me.DataStart)
                    bRes.BoolVal = .GetValOfObjInt64(objJDat, cNmeDtaEnd, Me.DataEnd)
                    bRes.BoolVal = .GetValOfObjInt64(objJDat, cNmeDtaLen, Me.DataLengthTot)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeDtaTyp, Me.DataType)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeDtaGID, Me.DataGuid)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeConLoc, Me._ConLoc)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeConRem, Me._ConRem)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeConPrt, Me._ConPrt)
                    If Me._DtaWithPayload Then
                        ' This comes after the offset fields, so offsets read from JSON are kept
                        ' and only those still at -1 are derived from the payload.
                        bRes.BoolVal = .GetValOfObjString(objJDat, cNmeDtaVAL, Me.DataPayload)
                    Else
                        ' Clears the payload instead of reading DATA; with the offsets still at
                        ' -1, this sets length 0, start 0 and end -1.
                        Me.DataPayload = String.Empty
                    End If
                End With
                SetDataString = bRes.BoolVal
            Catch ex As Exception
                SetDataString = False
            End Try
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Log entry recording when a task started and ended, together with the connection addresses,
    ''' protocol and source label; the duration is derived, not stored.
    ''' </summary>
    Public Class KsSvrLogEntryTime
        Inherits KsSvrLogEntryBase

#Region "CONSTANTS"
        Private Const cNmeConRem As String = "RemAddr"
        Private Const cNmeConLoc As String = "LocAddr"
        Private Const cNmeConPrt As String = "Protocoll"
        ''' <summary>
        ''' Source, start and end reuse the key names of the data entry, but here start and end hold
        ''' dates rather than numbers.
        ''' </summary>
        Private Const cNmeTmeSrc As String = "DtaSource"
        Private Const cNmeTmeStt As String = "DtaStart"
        Private Const cNmeTmeEnd As String = "DtaEnd"
        Private Const cNmeTmeTsk As String = "DtaTask"
#End Region

        Private _ConRem As String = String.Empty 'Client Addr
        Private _ConLoc As String = String.Empty 'Server Addr
        Private _ConPrt As String = String.Empty
        Private _Source As String = String.Empty
        ''' <summary>
        ''' Until assigned, these hold the default DateTime value, so an entry built with the
        ''' parameterless constructor serializes both times as that default.
        ''' </summary>
        Private _DteStrt As DateTime
        Private _DteEnde As DateTime
        Private _TaskData As String = String.Empty

#Region "CONSTRUCTOR"
        Public Sub New()
            MyBase.New()
            MyBase.DsType = "PROT"
            ' Same tagging as the data entry, with TME as the entry kind.
            MyBase.EntryType = "TME"
            MyBase.Format = "JSN"
        End Sub

        Public Sub New(ByVal Start As DateTime, ByVal [End] As DateTime)
            MyBase.New()
            MyBase.DsType = "PROT"
            MyBase.EntryType = "TME"
            MyBase.Format = "JSN"
            Me.StartTime = Start
            Me.EndTime = [End]
        End Sub

        Public Sub New(ByVal xSource As String, ByVal Start As DateTime, ByVal [End] As DateTime)
            MyBase.New()
            MyBase.DsType = "PROT"
            MyBase.EntryType = "TME"
            MyBase.Format = "JSN"
            Me.Source = xSource
            Me.StartTime = Start
            Me.EndTime = [End]
        End Sub

        Public Sub New(ByVal Start As DateTime, ByVal [End] As DateTime, ByVal Task As String)
            MyBase.New()
            MyBase.DsType = "PROT"
            MyBase.EntryType = "TME"
            MyBase.Format = "JSN"
            Me.StartTime = Start
            Me.EndTime = [End]
            Me.TaskData = Task
        End Sub

        Public Sub New(ByVal xSource As String, ByVal Start As DateTime, ByVal [End] As DateTime, ByVal Task As String)
            MyBase.New()
            MyBase.DsType = "PROT"
            MyBase.EntryType = "TME"
            MyBase.Format = "JSN"
            Me.Source = xSource
            Me.StartTime = Start
            Me.EndTime = [End]
            Me.TaskData = Task
        End Sub
#End Region

#Region "PROPERTIES"
        'Gibt die Adresse des Client als String zurück
        Public Property ConnAddrRem() As String
            Get
                Return _ConRem
            End Get
            Set(ByVal value As String)
                _ConRem = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt die Adresse des Servers als String zurück
        Public Property ConnAddrLoc() As String
            Get
                Return _ConLoc
            End Get
            Set(ByVal value As String)
                _ConLoc = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt die Protokoll des verwendeten Protokolls als String zurück
        Public Property ConnProt() As String
            Get
                Return _ConPrt
            End Get
            Set(ByVal value As String)
                _ConPrt = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt ab bzw. setzt den Startzeitpunkt bzw. den Datumzeit-Wert ab dem die Methode ausgeführt wurde.
        Public Property StartTime() As DateTime
            Get
                Return _DteStrt
            End Get
            Set(ByVal value As DateTime)
                _DteStrt = value
            End Set
        End Property

        'Gibt ab bzw. setzt den Endzeitpunkt bzw. den Datumzeit-Wert bis zu dem die Methode ausgeführt wurde.
        Public Property EndTime() As DateTime
            Get
                Return _DteEnde
            End Get
            Set(ByVal value As DateTime)
                _DteEnde = value
            End Set
        End Property

        'Gibt ab bzw. setzt welche Funktion ausgeführt wird.
        <Obsolete("Diese Eigenschaft steht nur noch aus Gründen der Abwärtskompatibilität zur Verfügung, stattdessen ""TaskData"" benutzen!", False)> _
        Public Property TimeTask() As String
            Get
                ' TimeTask is kept only as an alias of TaskData; both read and write the same
                ' field with the same trimming.
                Return _TaskData
            End Get
            Set(ByVal value As String)
                _TaskData = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt ab bzw. setzt welche Funktion ausgeführt wird.
        Public Property TaskData() As String
            Get
                Return _TaskData
            End Get
            Set(ByVal value As String)
                _TaskData = (String.Empty & value).Trim()
            End Set
        End Property

        'Gibt die erforderliche Zeit zurück.
        Public ReadOnly Property TimeSpan() As TimeSpan
            Get
                ' End minus start, so the result is negative when the end lies before the start,
                ' and zero when neither time has been set.
                Return _DteEnde.Subtract(_DteStrt)
            End Get
        End Property

        Public Property Source() As String
            Get
                Return _Source
            End Get
            Set(ByVal value As String)
                _Source = String.Empty & value
            End Set
        End Property
#End Region

#Region "FUNCTIONS"
        ''' <summary>
        ''' Same scheme as the data entry's GetDataString, writing start and end through the
        ''' handler's date setter; the derived duration is not written.
        ''' </summary>
        Protected Overrides Function GetDataString(ByRef IsOk As Boolean) As String
            Try
                IsOk = True
                Dim objJDat As New KsJsnObject()
                Dim objKBH As New KsJsnObjHandler()
                Dim bRes As New KsBoolFlag(True)
                bRes.TriggerTrue = False
                With objKBH
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeTmeSrc, Me._Source)
                    bRes.BoolVal = .SetValOfObjDate(objJDat, cNmeTmeStt, "", Me.StartTime)
                    bRes.BoolVal = .SetValOfObjDate(objJDat, cNmeTmeEnd, "", Me.EndTime)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeTmeTsk, Me.TaskData)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeConLoc, Me._ConLoc)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeConRem, Me._ConRem)
                    bRes.BoolVal = .SetValOfObjString(objJDat, cNmeConPrt, Me._ConPrt)
                End With
                If bRes.BoolVal Then
                    IsOk = True
                    Dim strJSon As String = String.Empty
                    If objJDat.ToJson(strJSon, False) Then
                        IsOk = True
                        Return strJSon
                    Else
                        IsOk = False
                        Return String.Empty
                    End If
                Else
                    IsOk = False
                    Return String.Empty
                End If
            Catch ex As Exception
                IsOk = False
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Mirrors the data entry's SetDataString for the time keys, returning False on a parse
        ''' failure, on a False collected handler result, or on an exception.
        ''' </summary>
        Protected Overrides Function SetDataString(ByVal Data As String) As Boolean
            Try
                SetDataString = True
                'Daten Deserialisieren
                Dim objJDat As New KsJsnObject()
                'Daten Parsen
                If Not objJDat.FromJson(Data) Then
                    SetDataString = False
                    Exit Function
                End If
                Dim objKBH As New KsJsnObjHandler()
                Dim bRes As New KsBoolFlag(True)
                bRes.TriggerTrue = False
                With objKBH
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeTmeSrc, Me._Source)
                    ' StartTime and EndTime are properties passed for write-back, and their
                    ' setters do no checks, so whatever date the handler yields is stored as is.
                    bRes.BoolVal = .GetValOfObjDate(objJDat, cNmeTmeStt, "", Me.StartTime)
                    bRes.BoolVal = .GetValOfObjDate(objJDat, cNmeTmeEnd, "", Me.EndTime)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeTmeTsk, Me.TaskData)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeConLoc, Me._ConLoc)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeConRem, Me._ConRem)
                    bRes.BoolVal = .GetValOfObjString(objJDat, cNmeConPrt, Me._ConPrt)
                End With
                SetDataString = bRes.BoolVal
            Catch ex As Exception
                SetDataString = False
            End Try
        End Function
#End Region

    End Class

End Namespace
