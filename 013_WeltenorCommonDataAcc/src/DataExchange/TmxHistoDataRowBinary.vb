Imports ObleZa.Common
Imports System.IO
Imports ObleZa.Common.DAP
Imports Weltenor.Common.DataAcc.TlvHandling
Namespace DataExchange
<TmxCodeInfo("Max Beispiel", "2010-02-09", "0.1.0", LastChangeDesc:="")> _
<Serializable()> _
<TmxDataTransferObject("0.9.0")> _
<TmxHandleTlv(200448, TlvBinary.KsTlvBinDataTypes.TmxHistoDataRowBinary)> _
Public Class TmxHistoDataRowBinary
    Inherits ArrayList

    Const cTAGID As Int32 = 200448

    Private _thrdObj As Object

    ''' <summary>Default-Konstruktor der Klasse</summary>
    Public Sub New()
        MyBase.New()
        _thrdObj = New Object
    End Sub

    ''' <summary>Dieser Konstruktor übernimmt die Anzahl der Datenobjekte die die ArrayList aufzunehmen hat.</summary>
    Public Sub New(ByVal Elements As Int32)
        MyBase.New(Elements)
        _thrdObj = New Object
        For i As Integer = 1 To Elements
            MyBase.Add(New Object)
        Next
    End Sub

    ''' <summary>Überschreibt die Add-Prozedur der ArrayList und prüft den Typ der Objekte die der Array hinzugefügt werden sollen und akzeptiert
    ''' nur KsTlvBin-Objekte</summary>
    ''' <param name="value">Das TvsTlvBin-Objekt das zur Liste hinzugefügt werden soll</param>
    ''' <returns>Ordinal-Nummer</returns>
    ''' <remarks>-1  = Fehler</remarks>
    Public Overrides Function Add(ByVal value As Object) As Int32
        Dim ltlv As TlvBinary.KsTlvBinBase = Nothing
        Dim li As Int32
        Try
            ltlv = CType(value, TlvBinary.KsTlvBinBase)
            Select Case ltlv.TypeIDenm
                Case TlvBinary.KsTlvBinDataTypes.Int32 _
                , TlvBinary.KsTlvBinDataTypes.Boolean _
                , TlvBinary.KsTlvBinDataTypes.Double _
                , TlvBinary.KsTlvBinDataTypes.UCStr _
                , TlvBinary.KsTlvBinDataTypes.Int64 _
                , TlvBinary.KsTlvBinDataTypes.DateTimeTmx _
                , TlvBinary.KsTlvBinDataTypes.AsciiFloat
                    li = MyBase.Add(value)
                    Return li

                Case Else
                    Throw New ApplicationException("Diese TLV-Type-ID wird von dieser Sammlung nicht unterstützt!")
            End Select
        Catch ex As Exception
            Return -1
        End Try


    End Function

    ''' <summary>Überschreibt die Add-Prozedur der ArrayList und prüft den Typ der Objekte die der Array hinzugefügt werden sollen und akzeptiert
    ''' nur KsTlvBin-Objekte. Diese Variante ist nötig wenn die Defaultvariante wegen false-positiv-Bestärkung nicht genutzt werden kann.</summary>
    ''' <param name="Value">Das TvsTlvBin-Objekt das zur Liste hinzugefügt werden soll</param>
    ''' <returns>Ordinal-Nummer</returns>
    ''' <remarks>-1  = Fehler</remarks>
    Public Overloads Function Add(ByVal Value As TlvBinary.KsTlvBinBase) As Int32
        Try
            Return MyBase.Add(Value)
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>Liefert die Werte-Property des Elementes mit der gewünschten Ordinal-Nummer; Returnwert Nothing = Kein Element mit der gesuchten Ordinialnummer
    ''' vorhanden</summary>
    ''' <param name="OrdnialNr">Index des gesuchten Elementes in Form einer Ordnialnummer</param>
    ''' <returns>Inhalt der Values-Property des gesuchten Elementes oder Nothing</returns>
    Public Function GetValueByNr(ByVal OrdnialNr As Int32) As Object
        Try
            Dim LTLV As TlvBinary.KsTlvBinBase = Nothing
            Dim i As Int32
            If OrdnialNr > -1 And OrdnialNr < Count Then
                'Die OrdnialNr sollte direkt zutreffen
                LTLV = CType(Me(OrdnialNr), TlvBinary.KsTlvBinBase)
                If LTLV.TagID <> OrdnialNr Then
                    '    Das IDX paßt nicht; teste alle Elemente
                    LTLV = Nothing
                    For i = 0 To Count - 1
                        If CType(Me(i), TlvBinary.KsTlvBinBase).TagID = OrdnialNr Then
                            LTLV = CType(Me(i), TlvBinary.KsTlvBinBase)
                            Exit For
                        End If
                    Next
                End If
            Else
                '   Index passt nicht, also linear suchen           
                LTLV = Nothing
                For i = 0 To Count - 1
                    If CType(Me(i), TlvBinary.KsTlvBinBase).TagID = OrdnialNr Then
                        LTLV = CType(Me(i), TlvBinary.KsTlvBinBase)
                        Exit For
                    End If
                Next
            End If
            'Ist irgendwas gefunden worden?
            If LTLV Is Nothing Then Return Nothing
            'Was kann zurückgeliefert werden....
            Select Case LTLV.TypeIDenm
                Case TlvBinary.KsTlvBinDataTypes.Boolean
                    Return CType(LTLV, TlvBinary.KsTlvBinBoolean).Value
                Case TlvBinary.KsTlvBinDataTypes.DateTimeTmx
                    Return CType(LTLV, TlvBinary.KsTlvBinDateTmx).Value
                Case TlvBinary.KsTlvBinDataTypes.Double
                    Return CType(LTLV, TlvBinary.KsTlvBinDouble).Value
                Case TlvBinary.KsTlvBinDataTypes.AsciiFloat
                    Return CType(LTLV, TlvBinary.KsTlvBinAsciiFloat).ValueFloat
                Case TlvBinary.KsTlvBinDataTypes.Int32
                    Return CType(LTLV, TlvBinary.KsTlvBinInt32).Value
                Case TlvBinary.KsTlvBinDataTypes.Int64
                    Return CType(LTLV, TlvBinary.KsTlvBinInt64).Value
                Case TlvBinary.KsTlvBinDataTypes.UCStr
                    Return CType(LTLV, TlvBinary.KsTlvBinUCStr).value
                Case Else
                    Return Nothing
            End Select
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>Liefert das Element mit der gewünschten Ordinal-Nummer; Returnwert Nothing = Kein Element mit der gesuchten Ordinialnummer
    ''' vorhanden</summary>
    ''' <param name="OrdnialNr">Index des gesuchten Elementes in Form einer Ordnialnummer</param>
    ''' <returns>Das gesuchte Element oder Nothing</returns>
    Public Function GetItemByNr(ByVal OrdnialNr As Int32) As Object
        Try
            Dim LTLV As TlvBinary.KsTlvBinBase = Nothing
            Dim i As Int32
            If OrdnialNr > -1 And OrdnialNr < Count Then
                'Die OrdnialNr sollte direkt zutreffen
                LTLV = CType(Me(OrdnialNr), TlvBinary.KsTlvBinBase)
                If LTLV.TagID <> OrdnialNr Then
                    '    Das IDX paßt nicht; teste alle Elemente
                    LTLV = Nothing
                    For i = 0 To Count - 1
                        If CType(Me(i), TlvBinary.KsTlvBinBase).TagID = OrdnialNr Then
                            LTLV = CType(Me(i), TlvBinary.KsTlvBinBase)
                            Exit For
                        End If
                    Next
                End If
            Else
                '   Index passt nicht, also linear suchen           
                LTLV = Nothing
                For i = 0 To Count - 1
                    If CType(Me(i), TlvBinary.KsTlvBinBase).TagID = OrdnialNr Then
                        LTLV = CType(Me(i), TlvBinary.KsTlvBinBase)
                        Exit For
                    End If
                Next
            End If
            Return LTLV
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#Region " Serialisierung "


    ''' <summary>Konvertiert die gesamte Liste inklusive der TVS-TLV-Objekte die sie enthält in einen Byte-Array</summary>
    ''' <returns>Byte-Array mit den Daten</returns>
    ''' <remarks> Nothing = Fehler</remarks>
    <TmxInternalToTlv()> Public Function ToTlv() As Byte()
        Dim MS As MemoryStream = Nothing
        Try
            MS = New MemoryStream
            Dim DataByte() As Byte = Nothing
            Dim lTlv As Object
            Dim LDataLen As UInt32 = 0 'GesamtLen ohne Header
            'Struktur-Header aufbauen...
            MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
            MS.Write(BitConverter.GetBytes(LDataLen), 0, 4)
            MS.WriteByte(TlvBinary.KsTlvBinDataTypes.TLVstruct)


            '   dieses Objekt Konvertieren....
            DataByte = Nothing
            For Each lTlv In Me
                DataByte = Nothing
                DataByte = CType(lTlv, TlvBinary.KsTlvBinBase).GetTlvBytes
                LDataLen += CType(DataByte.Length, UInt32)
                MS.Write(DataByte, 0, DataByte.Length)
            Next

            'Header aktualisieren (Länge auf gesamtge TLV-Länge einstellen)
            MS.Position = 4
            MS.Write(BitConverter.GetBytes(LDataLen), 0, 4)

            'MemoryStream zurücksetzen, in Byte-Array wandeln und zurückgeben....
            MS.Flush()
            MS.Position = 0
            Return MS.ToArray
        Catch ex As Exception
            Return Nothing
        Finally
            If MS IsNot Nothing Then
                MS.Close()
                MS.Dispose()
            End If
        End Try
    End Function

    ''' <summary>Konvertiert die TLV-Inhalte des übergebenen Byte-Arrays und fügt sie der Liste hinzu.</summary>
    ''' <param name="Data">Byte-Array mit den Daten / und Header</param>
    ''' <returns>True / False</returns>
    ''' <remarks>Liefert False wenn ein Fehler auftritt.</remarks>
    <TmxInternalFromTlv()> Public Function FromTlv(ByVal Data() As Byte) As Boolean
        'InputParameter prüfen auf allgemeine Konsistenz.....
        'daten aufbereiten.....
        Dim MS As MemoryStream = Nothing


        Try
            MS = New MemoryStream(Data)
            Dim B(3) As Byte
            MS.Read(B, 0, 4)
            Dim TagID As Int32 = BitConverter.ToInt32(B, 0)
            TagID = TagID And &HFFFFFF
            If TagID <> cTAGID Then
                'Der TagID ist ungültig !
                Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", TagID, cTAGID)
            End If

            'Daten-Feld-Länge lesen (laut Header)
            If MS.Read(B, 0, 4) < 4 Then Throw New EndOfStreamException()
            Dim DataLen As UInt32 = BitConverter.ToUInt32(B, 0)

            'Inhaltsdaten übertragen...
            Dim Dat() As Byte = Nothing
            If DataLen > 0 Then
                '    Es sind Daten vorhanden, also mit höchster Wahrscheinlichkeit eine TLV-Struktur,
                '    aber das prüft eh die TLV-Factory....
                ReDim Dat(DataLen - 1)

                MS.Position = 9
                If MS.Read(Dat, 0, Dat.Length) < Dat.Length Then Throw New EndOfStreamException()
            End If
            'TLV-Factory benutzen um aus den Inhalts-Daten TLV-Strukturen auszupacken
            Dim TLVfab As New TlvBinary.KsTlvBinNativeTypeFactory(Dat)
            'TLV-Analyse starten und prüfen ob es Fehler gab; Fehler können durch aufrufen der
            'Liste Errors herausgefunden werden...
            Dim tv As TlvBinary.KsGenericCollection(Of TlvBinary.KsTlvBinInfoEx)
            Dim b1 As Boolean   'ausfüllen für Analyzecheck...
            tv = TLVfab.AnalyseData(b1)
            If Not b1 Then
                '    Hier muß leider eine Exception gefeuert werden, da sonst keine saubere
                '    Fehlerbehandlung möglich ist....
                Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmcConntextionDict.FromTLV")
            End If

            'Jetzt die Daten aus der Factory heraussuchen die analysiert wurden und in dieser List landen sollen....
            Dim li As TlvBinary.KsTlvBinInfoEx
            For Each li In tv
                Select Case li.TypeIDenm
                    Case TlvBinary.KsTlvBinDataTypes.AsciiFloat
                        Me.Add(New TlvBinary.KsTlvBinAsciiFloat(Dat, li))
                    Case TlvBinary.KsTlvBinDataTypes.Boolean
                        Me.Add(New TlvBinary.KsTlvBinBoolean(Dat, li))
                    Case TlvBinary.KsTlvBinDataTypes.DateTimeTmx
                        Me.Add(New TlvBinary.KsTlvBinDateTmx(Dat, li))
                    Case TlvBinary.KsTlvBinDataTypes.Double
                        Me.Add(New TlvBinary.KsTlvBinDouble(Dat, li))
                    Case TlvBinary.KsTlvBinDataTypes.Int32
                        Me.Add(New TlvBinary.KsTlvBinInt32(Dat, li))
                    Case TlvBinary.KsTlvBinDataTypes.Int64
                        Me.Add(New TlvBinary.KsTlvBinInt64(Dat, li))
                    Case TlvBinary.KsTlvBinDataTypes.UCStr
                        Me.Add(New TlvBinary.KsTlvBinUCStr(Dat, li))
                End Select
            Next

            Return True

        Catch ex As Exception
            Return False
        Finally
            If MS IsNot Nothing Then
                MS.Close()
                MS.Dispose()
            End If
        End Try
    End Function

    ''' <summary>Erzeugt einen (Deep)Clone der Instanz als neues Objekt</summary>
    ''' <returns>Ein (Deep)Clone als TmxHistoDataRowBinary-Objekt</returns>
    ''' <remarks>Nothing = Fehler</remarks>
    Public Function MyClone() As TmxHistoDataRowBinary
        Dim mbin As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As System.IO.MemoryStream
        SyncLock _thrdObj
            Try
                mbin = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ms = New System.IO.MemoryStream
                mbin.Serialize(ms, Me)
                ms.Position = 0
                Return CType(mbin.Deserialize(ms), TmxHistoDataRowBinary)
            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function

    ''' <summary>Konvertiert das Objekt in einen base64-String; Diese Überladung wird dazu genutzt wenn der Datensatz an einen Datencontainer übergeben werden muß</summary>
    ''' <returns>base64-String</returns>
    Public Function MyCloneStrB64() As String
        Dim mbin As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Dim ms As System.IO.MemoryStream
        SyncLock _thrdObj
            Try
                mbin = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ms = New System.IO.MemoryStream
                mbin.Serialize(ms, Me)
                ms.Position = 0
                Return Convert.ToBase64String(ms.ToArray)
            Catch ex As Exception
                Return String.Empty
            End Try
        End SyncLock
    End Function

    ''' <summary>Konvertiert einen base64-String in ein neues TmxHistoDataRowBinary-Objekt</summary>
    ''' <returns>TmxHistoDataRowBinary als neues Objekt</returns>
    ''' <remarks>Nothing = Fehler</remarks>
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxHistoDataRowBinary
        Try
            Return Deserial(New System.IO.MemoryStream(System.Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>Konvertiert die Object-Struktur aus einem Byte-Array in ein neues TmxHistoDataRowBinary-Objekt.</summary>
    ''' <returns>TmxHistoDataRowBinary als neues Objekt</returns>
    ''' <remarks>Nothing = Fehler</remarks>
    Public Shared Function Deserial(ByVal Data() As Byte) As TmxHistoDataRowBinary
        Try
            Return Deserial(New System.IO.MemoryStream(Data))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>Konvertiert die Object-Struktur aus einem MemoryStream in ein neues TmxHistoDataRowBinary-Objekt</summary>
    ''' <param name="MS">MemoryStream mit den Daten</param>
    ''' <returns>TmxHistoDataRowBinary als neues Objekt</returns>
    ''' <remarks>Nothing = Fehler</remarks>
    Public Shared Function Deserial(ByVal MS As System.IO.MemoryStream) As TmxHistoDataRowBinary
        Dim mbin As System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        Try
            mbin = New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
            mbin.Binder = New HistoDataRowBinder()
            MS.Position = 0
            Return CType(mbin.Deserialize(MS), TmxHistoDataRowBinary)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>Lässt beim Deserialisieren nur Typen dieser Bibliotheken sowie einfache Basistypen zu</summary>
    Friend NotInheritable Class HistoDataRowBinder
        Inherits System.Runtime.Serialization.SerializationBinder

        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            Dim asmName As String = New System.Reflection.AssemblyName(assemblyName).Name
            Dim t As Type = Nothing
            If asmName = GetType(TmxHistoDataRowBinary).Assembly.GetName().Name _
            OrElse asmName = GetType(TlvBinary.KsTlvBinBase).Assembly.GetName().Name _
            OrElse asmName = GetType(Object).Assembly.GetName().Name Then
                t = Type.GetType(typeName & ", " & assemblyName, False)
            End If
            If t Is Nothing OrElse (t.Assembly Is GetType(Object).Assembly AndAlso Not IsAllowedCoreType(t)) Then
                Throw New System.Runtime.Serialization.SerializationException("Typ nicht zulässig: " & typeName)
            End If
            Return t
        End Function

        Private Shared Function IsAllowedCoreType(ByVal t As Type) As Boolean
            If t.IsArray Then Return IsAllowedCoreType(t.GetElementType())
            Return t.IsPrimitive OrElse t.IsEnum OrElse t Is GetType(Object) OrElse t Is GetType(String) _
                OrElse t Is GetType(ArrayList) OrElse t Is GetType(DateTime) OrElse t Is GetType(Decimal) _
                OrElse t Is GetType(TimeSpan) OrElse t Is GetType(Guid)
        End Function
    End Class
#End Region

End Class


End Namespace
