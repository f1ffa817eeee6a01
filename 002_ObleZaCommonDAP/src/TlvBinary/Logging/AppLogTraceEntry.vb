Imports ObleZa.Common.DAP.TlvBinary.TypeFactory
Imports System.IO

Namespace TlvBinary.Logging
    ''' <summary>
    ''' Ablaufverfolgungseintrag des Anwendungsprotokolls (Logeintrag)
    ''' </summary>
    <Serializable()> _
    Public Class AppLogTraceEntry
        Inherits LogBasic

#Region "Konstruktor"

        ' Setzt die Verzeichnisse und andere Voreinstellungen
        Private Sub Initialize()
            ' KsTagIdLogTrace (65025) is the record tag for the whole trace entry. The three nested strings below
            ' are registered under names that the property accessors and the decode handler look
            ' up, so the name keys and their tag ids (10, 11, 13) must stay in step with both.
            TagID = KsTlvBinBasics.KsTagIdLogTrace
            ' Every decodable constructor calls this before anything else. Tags missing from
            ' incoming data therefore keep these empty defaults instead of leaving the dictionary
            ' without the key.
            Me.TagDict.Add("Function", New KsTlvBinString(10))
            Me.TagDict.Add("Stack", New KsTlvBinString(11))
            Me.TagDict.Add("Params", New KsTlvBinString(13))
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags ohne Parameterwerte
        ''' und ohne Aufrufliste
        ''' </summary>
        ''' <param name="Message">Fehlermeldung</param>
        Public Sub New(Message As String)
            Initialize()
            TagID = KsTlvBinBasics.KsTagIdLogTrace
            LogLevel = KsLogLevel.Trace
            Me.Message = Message
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags ohne Parameterwerte
        ''' und ohne Aufrufliste
        ''' </summary>
        ''' <param name="LogLvl">Protokollebene</param>
        ''' <param name="Message">Fehlermeldung</param>
        Public Sub New(LogLvl As KsLogLevel, Message As String)
            Initialize()
            LogLevel = LogLvl
            Me.Message = Message
            Me.Function = Me.Function
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags ohne Parameterwerte
        ''' und ohne Aufrufliste
        ''' </summary>
        ''' <param name="Message">Fehlermeldung</param>
        ''' <param name="Function">Funktion, die den Vorgang ausgelöst hat</param>
        Public Sub New(Message As String, [Function] As String)
            Initialize()
            ' Overloads without a level argument always record at Trace level.
            LogLevel = KsLogLevel.Trace
            Me.Message = Message
            Me.Function = [Function]
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags ohne Parameterwerte
        ''' und ohne Aufrufliste
        ''' </summary>
        ''' <param name="LogLvl">Protokollebene</param>
        ''' <param name="Message">Fehlermeldung</param>
        ''' <param name="Function">Funktion, die den Vorgang ausgelöst hat</param>
        Public Sub New(LogLvl As KsLogLevel, Message As String, [Function] As String)
            Initialize()
            LogLevel = LogLvl
            Me.Message = Message
            Me.Function = [Function]
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags mit
        ''' Parameterwerten und ohne Aufrufliste
        ''' </summary>
        ''' <param name="Message">Fehlermeldung</param>
        ''' <param name="Function">Funktion, die den Vorgang ausgelöst hat</param>
        ''' <param name="ParamVals">Parameterwerte, mit denen die Funktion 
        ''' aufgerufen wurde</param>
        Public Sub New(Message As String, [Function] As String, ParamVals As String)
            Initialize()
            LogLevel = KsLogLevel.Trace
            Me.Message = Message
            Me.Function = [Function]
            ParamValues = ParamVals
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags mit
        ''' Parameterwerten und ohne Aufrufliste
        ''' </summary>
        ''' <param name="LogLvl">Protokollebene</param>
        ''' <param name="Message">Fehlermeldung</param>
        ''' <param name="Function">Funktion, die den Vorgang ausgelöst hat</param>
        ''' <param name="ParamVals">Parameterwerte, mit denen die Funktion 
        ''' aufgerufen wurde</param>
        Public Sub New(LogLvl As KsLogLevel, Message As String, [Function] As String, _
                        ParamVals As String)
            Initialize()
            LogLevel = LogLvl
            Me.Message = Message
            Me.Function = [Function]
            ParamValues = ParamVals
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags mit Parameterwerten
        ''' und mit einer Aufrufliste
        ''' </summary>
        ''' <param name="Message">Fehlermeldung</param>
        ''' <param name="Function">Funktion, die den Vorgang ausgelöst hat</param>
        ''' <param name="ParamVals">Parameterwerte, mit denen die Funktion 
        ''' aufgerufen wurde</param>
        ''' <param name="CallStack">Aufrufliste</param>
        Public Sub New(Message As String, [Function] As String, ParamVals As String, _
                       CallStack As String)
            Initialize()
            LogLevel = KsLogLevel.Trace
            Me.Message = Message
            Me.Function = [Function]
            Me.CallStack = CallStack
            ParamValues = ParamVals
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz eines Ablaufverfolgungseintrags mit Parameterwerten
        ''' und mit einer Aufrufliste
        ''' </summary>
        ''' <param name="LogLvl">Protokollebene</param>
        ''' <param name="Message">Fehlermeldung</param>
        ''' <param name="Function">Funktion, die den Vorgang ausgelöst hat</param>
        ''' <param name="ParamVals">Parameterwerte, mit denen die Funktion 
        ''' aufgerufen wurde</param>
        ''' <param name="CallStack">Aufrufliste</param>
        Public Sub New(LogLvl As KsLogLevel, Message As String, [Function] As String, _
                       ParamVals As String, CallStack As String)
            Initialize()
            LogLevel = LogLvl
            Me.Message = Message
            Me.Function = [Function]
            Me.CallStack = CallStack
            ParamValues = ParamVals
        End Sub
        ''' <summary>
        ''' Erzeugt eine neue Instanz einer Ablaufnachricht des Anwendungsprotokolls, so
        ''' dass Arrays weniger kopiert werden müssen.
        ''' </summary>
        ''' <param name="Data">TLV Datenstrom mit Daten; ist immer größer,
        ''' als die Daten, die diese Instanz enthalten sollen - Value kann auch NULL sein</param>
        ''' <remarks>Nutzdaten eines anderen TLV-Datenstroms</remarks>
        Public Sub New(Data() As Byte)
            ' Data is a complete TLV record for this entry. Initialize must run first because the
            ' decode handler only replaces the tags it actually finds.
            Initialize()
            FromTlvBytes(Data)
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz einer Ablaufverfolgung für das Anwendungsprotokoll, 
        ''' sodass Arrays weniger kopiert werden müssen.
        ''' </summary>
        ''' <param name="Data">TLV-Datenstrom mit der Nachricht als Nutzdaten eines anderen 
        ''' TLV-Datenstroms</param>
        ''' <param name="Info">Infostruktur zum TLV-Datensatz</param>
        Public Sub New(ByRef Data() As Byte, Info As KsTlvBinInfoEx)
            Initialize()
            ' The buffer is sized to exactly one record, so the decoder sees only this entry. For
            ' example, Start=100 and TotLength=40 copies source bytes 100..139 into MyData(0..39).
            Dim MyData(Info.TotLength - 1) As Byte

            ' ConstrainedCopy throws if Start+TotLength runs past the end of Data, and then leaves
            ' MyData unchanged.
            Array.ConstrainedCopy(Data, Info.Start, MyData, 0, Info.TotLength)
            FromTlvBytes(MyData)
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz einer Ablaufverfolgung für das Anwendungsprotokoll, 
        ''' sodass Arrays weniger kopiert werden müssen.
        ''' </summary>
        ''' <param name="DataStream">Quelldatenstrom</param>
        ''' <param name="Info">Infostruktur zum TLV-Datensatz</param>
        Public Sub New(ByRef DataStream As FileStream, Info As KsTlvBinInfoEx)
            Initialize()
            Dim MyData(Info.TotLength - 1) As Byte

            ' This moves the caller's stream. After the read it sits behind the bytes just
            ' consumed, not where the caller left it.
            DataStream.Position = Info.Start
            If DataStream.Read(MyData, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()
            FromTlvBytes(MyData)
        End Sub

        ''' <summary>
        ''' Erzeugt eine neue Instanz einer Ablaufverfolgung für das Anwendungsprotokoll, 
        ''' sodass Arrays weniger kopiert werden müssen.
        ''' </summary>
        ''' <param name="DataStream">Quelldatenstrom</param>
        ''' <param name="Info">Infostruktur zum TLV-Datensatz</param>
        Public Sub New(ByRef DataStream As MemoryStream, Info As KsTlvBinInfoEx)
            Initialize()
            Dim MyData(Info.TotLength - 1) As Byte

            ' Same as the FileStream overload. The position is set absolutely from Info.Start, so
            ' records can be read in any order.
            DataStream.Position = Info.Start
            If DataStream.Read(MyData, 0, Info.TotLength) < Info.TotLength Then Throw New EndOfStreamException()
            FromTlvBytes(MyData)
        End Sub

#End Region

#Region "Eigenschaften"

        ''' <summary>
        ''' Parameterwerte, mit denen die Funktion, in der der Fehler auftrat,
        ''' aufgerufen wurde
        ''' </summary>
        ''' <value>unverändert übernommene Parameterwerte als
        ''' eine Zeichenkette</value>
        ''' <returns>Parameterwerte, mit denen die Funktion, in der der Fehler
        ''' auftrat, aufgerufen wurde</returns>
        Public Property ParamValues As String
            Get
                ' The key "Params" must match the name registered in Initialize. After decoding,
                ' this reads the object the handler put into the dictionary.
                Return TagDict.GetTag(Of KsTlvBinString)("Params").value
            End Get
            Set(value As String)
                TagDict.GetTag(Of KsTlvBinString)("Params").value = value
            End Set
        End Property

        ''' <summary>
        ''' Aufrufliste zur Funktion
        ''' </summary>
        ''' <value>beschreibt die Kette der Funktionsaufrufe, die dazu führten,
        ''' dass die Funktion, in der der Fehler auftrat, aufgerufen wurde</value>
        ''' <returns>Aufrufliste zur Funktion</returns>
        Public Property CallStack As String
            Get
                ' The key "Stack" must match the name registered in Initialize and the one used by
                ' the decode handler.
                Return TagDict.GetTag(Of KsTlvBinString)("Stack").value
            End Get
            Set(value As String)
                TagDict.GetTag(Of KsTlvBinString)("Stack").value = value
            End Set
        End Property

        ''' <summary>
        ''' Funktion, die den Vorgang ausgelöst hat
        ''' </summary>
        ''' <value>Bezeichnung der Funktion, die eine andere Funktion
        ''' aufgerufen hatte</value>
        ''' <returns>Funktion, die die Ablaufverfolgung aufzeichnete</returns>
        Public Property [Function] As String
            Get
                ' The key "Function" must match the name registered in Initialize and the one used
                ' by the decode handler.
                Return TagDict.GetTag(Of KsTlvBinString)("Function").value
            End Get
            Set(value As String)
                TagDict.GetTag(Of KsTlvBinString)("Function").value = value
            End Set
        End Property

#End Region

#Region "Event-Handler"

        ' Behandelt das FromTlvBytes-Datenereignis, das durch den Konstruktor ausgelöst wird
        Private Sub AppLogTraceEntry_StrctFormTlvEvt(sender As Object, ByRef e As KsTlvBinBase.GetSetTlvHandlerEventArgs) Handles Me.StrctFormTlvEvt
            Dim Decode As KsTlvBinNativeTypeFactory
            Dim AllInfos As KsGenericCollection(Of KsTlvBinInfoEx)
            Dim DecodeOk As Boolean
            Dim TagInfoEx As KsTlvBinInfoEx

            ' Only the payload of this record is analysed here. The nested tags are decoded from
            ' it, not from the outer TLV header.
            Decode = New KsTlvBinNativeTypeFactory(GetDataBytes)
            ' The event is marked handled whether or not decoding succeeds. Success or failure is
            ' reported only through ResultOk.
            e.IsHandled = True
            AllInfos = Decode.AnalyseData(DecodeOk)
            If DecodeOk Then
                Try
                    ' Tags other than 10, 11 and 13 fall through the Select and are ignored.
                    ' Unknown tags therefore do not make decoding fail.
                    For Each TagInfoEx In AllInfos
                        Select Case TagInfoEx.TagID
                            Case 10 'Function
                                ' This replaces the dictionary entry with the decoded object
                                ' rather than copying a value into the default one.
                                TagDict("Function") = Decode.GetRefTypeTag(Of KsTlvBinString)(TagInfoEx)
                            Case 11 'Stack
                                TagDict("Stack") = Decode.GetRefTypeTag(Of KsTlvBinString)(TagInfoEx)
                            ' Records with tag 12 are passed over without being stored.
                            Case 12
                            Case 13 'Params
                                TagDict("Params") = Decode.GetRefTypeTag(Of KsTlvBinString)(TagInfoEx)
                        End Select
                    Next
                    e.ResultOk = True
                Catch Exc As Exception
                    e.ResultOk = False
                End Try
            Else
                e.ResultOk = False
            End If
        End Sub

        ' Behandelt das ToString-Datenereignis, das durch unsere ToString-Prozedur ausgelöst
        ' wird
        Private Sub AppLogTraceEntry_ToStringRequest(sender As Object, ByRef e As LogBasic.ToStringHandlerEventArgs) Handles Me.ToStringRequest
            Dim Value As String = ""

            ' The part is built as "Function - Params - Stack". For example, Function "Load",
            ' params "id=3" and stack "Main>Load" give "Load - id=3 - Main>Load". The & operator
            ' turns a Nothing value into an empty string.
            Value = Me.Function & " - " & ParamValues & " - " & CallStack

            e.IsHandled = True
            e.PartOfString = Value
        End Sub

#End Region

    End Class
End Namespace
