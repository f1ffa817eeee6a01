Imports System.IO
Imports System.Runtime.Serialization.Formatters.Binary
Imports Weltenor.Common.DataAcc.TlvHandling
Imports ObleZa.Common.DAP.TlvBinary
Imports ObleZa.Common.Server.Data

Namespace Personal
''' <summary>
''' Enthält alle ZIM-Daten, die eine Person betreffen
''' </summary>
<Serializable()> Public Class TmxPersonAddData01Col
    Inherits System.Collections.Generic.List(Of TmxPersonAddData01)
    ''' <summary> TlvTagID für den Collectionstrip </summary>
    Private Const cTAGID As Integer = &H31800
    ''' <summary> Thread-Objekt für Simultanzugriff und Locking </summary>
    Private _thrdObj As Object = New Object
    ''' <summary>Persönliche ID</summary>
    Private _PersID As Integer = 0
    ''' <summary>Persönliche Datenbank ID</summary>
    Public Property PersDbID As Integer
        Get
            Return _PersID
        End Get
        Set(ByVal value As Integer)
            _PersID = value
        End Set
    End Property
    ''' <summary>Überladene Methode zum Hinzufügen einer oder mehrer Zim-Daten ab Datenstruktur1</summary>
    ''' <param name="PersAddData">Zimdaten</param>
    ''' <returns>Erfole der Operation</returns>
    Public Overloads Function Add(ByVal PersAddData As TmxPersonAddData01) As Boolean
        Try
            Dim bDeleted As Boolean = False
            If PersAddData.IDint32 > 0 Then
                For i As Integer = 0 To Me.Count - 1
                    If Me.Item(i).IDint32 = PersAddData.IDint32 Then
                        bDeleted = True : Me.Remove(i) : MyBase.Add(PersAddData) : Exit For
                    End If
                Next
            End If
            If Not bDeleted Then MyBase.Add(PersAddData)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gleichnamige Methode mit TmxPersonAddData01 Parameter
    ''' </summary>
    ''' <param name="PersAddData">Zimdaten</param>
    ''' <returns>Erfolg der Operation</returns>
    Public Overloads Function Remove(ByVal PersAddData As TmxPersonAddData01) As Boolean
        Try
            MyBase.Remove(PersAddData)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gleichnamige Methode mit Index als Parameter
    ''' </summary>
    ''' <param name="Index">Index</param>
    ''' <returns>Erfolg der Operation</returns>
    Public Overloads Function Remove(ByVal Index As Integer) As Boolean
        Try
            MyBase.RemoveAt(Index)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' GIbt den gewünschten Index zurück
    ''' </summary>
    ''' <param name="Index">Index</param>
    ''' <value>Index</value>
    ''' <returns>Datenstruktur-AddDaten1</returns>
    Public Overloads ReadOnly Property item(ByVal Index As Integer) As TmxPersonAddData01
        Get
            Try
                Return MyBase.Item(Index)
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Untersucht die Col, ob es Überlappungen im zeitlichen Verlauf gibt
    ''' </summary>
    ''' <returns>Ergebnis des Tests</returns>
    Public Function CheckTimeSpans(ByRef IDX1 As Integer, ByRef IDX2 As Integer) As Boolean
        Dim ColThis As TmxPersonAddData01Col = Me
        Try
            Dim bOk As Boolean = True
            IDX1 = -1 : IDX2 = -1
            Me.Sort(New SortAddDataByDate)
            For i1 As Integer = 0 To Count - 1
                Dim rec1 As TmxPersonAddData01 = Me.Item(i1)
                If Not rec1.IsDeleted Then
                    For Each rec2 As TmxPersonAddData01 In ColThis
                        If Not Object.ReferenceEquals(rec1, rec2) AndAlso Not rec2.IsDeleted AndAlso Not rec2.Equals(rec1) Then
                            If rec1.DteVon >= rec2.DteVon And rec1.DteVon <= rec2.DteBis Then : IDX1 = i1 : IDX2 = ColThis.IndexOf(rec2) : Return False : End If
                            If rec1.DteBis >= rec2.DteVon And rec1.DteBis <= rec2.DteBis Then : IDX1 = i1 : IDX2 = ColThis.IndexOf(rec2) : Return False : End If
                            If rec2.DteVon >= rec1.DteVon And rec2.DteVon <= rec1.DteBis Then : IDX1 = i1 : IDX2 = ColThis.IndexOf(rec2) : Return False : End If
                            If rec2.DteBis >= rec1.DteVon And rec2.DteBis <= rec1.DteBis Then : IDX1 = i1 : IDX2 = ColThis.IndexOf(rec2) : Return False : End If
                        End If
                    Next
                End If
            Next
            Return bOk
        Catch ex As Exception
            Return False
        End Try
    End Function
    Public Function AdjustTimeSpans(ByVal IDX1 As Integer, ByVal IDX2 As Integer) As Boolean
        Try
            Dim bOk As Boolean = True
            Dim rec1 As TmxPersonAddData01 = Me.Item(IDX1) : Dim rec2 As TmxPersonAddData01 = Me.Item(IDX2)
            If rec1.IsDeleted Or rec2.IsDeleted Then Return False
            Dim bDeleteisGreater As Boolean = True
            If bDeleteisGreater = (rec2.DteVon > rec1.DteVon) Then
                rec1.DteBis = rec2.DteVon.AddDays(-1)
            ElseIf bDeleteisGreater = (rec2.DteVon < rec1.DteVon) Then
                rec2.DteBis = rec1.DteVon.AddDays(-1)
            Else
                If rec2.DteBis = rec1.DteBis Then
                    Dim dteDiff As TimeSpan = rec2.DteBis.Subtract(rec2.DteVon)
                    Dim dif As Integer = CInt(dteDiff.TotalDays) \ 2
                    rec1.DteBis = rec1.DteVon.AddDays(dif)
                    rec2.DteVon = rec1.DteVon.AddDays(dif + 1)
                Else
                    If rec2.DteBis > rec1.DteBis Then
                        rec2.DteVon = rec1.DteBis.AddDays(1)
                    Else
                        rec1.DteVon = rec2.DteBis.AddDays(1)
                    End If
                End If
            End If
            Return bOk
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>Gibt das kleinste Datum aller Personendaten zurück, die noch nicht als gelöscht gekennzeichnet sind</summary>
    ''' <param name="IsValid">Wenn True so handelt es sich um ein gültiges Datum, ansonsten wurde via Default ein minimales Datum zurückgegeben</param>
    ''' <returns>Datum (ggf. MinDate)</returns>
    Public Function GetMinDate(ByRef IsValid As Boolean) As Date
        Try
            If Me.Count = 0 Then IsValid = False : Return New Date(1900, 1, 1)
            Me.Sort(New SortAddDataByDate)
            For i As Integer = 0 To Me.Count - 1
                If Not Me.Item(i).IsDeleted Then IsValid = True : Return Me.Item(i).DteVon
            Next
            IsValid = False : Return New Date(1900, 1, 1)
        Catch ex As Exception
            IsValid = False : Return New Date(1900, 1, 1)
        End Try
    End Function
    ''' <summary>Gibt das größte Datum aller Personendaten zurück, die noch nicht als gelöscht gekennzeichnet sind</summary>
    ''' <param name="IsValid">Wenn True so handelt es sich um ein gültiges Datum, ansonsten wurde via Default ein maximales Datum zurückgegeben</param>
    ''' <returns>Datum (ggf. MaxDate)</returns>
    Public Function GetMaxDate(ByRef IsValid As Boolean) As Date
        Try
            If Me.Count = 0 Then IsValid = False : Return New Date(2100, 12, 31)
            Me.Sort(New SortAddDataByDate)
            For i As Integer = Me.Count - 1 To 0 Step -1
                If Not Me.Item(i).IsDeleted Then IsValid = True : Return Me.Item(i).DteBis
            Next
            IsValid = False : Return New Date(2100, 12, 31)
        Catch ex As Exception
            IsValid = False : Return New Date(2100, 12, 31)
        End Try
    End Function
    ''' <summary>
    ''' Gibt die ZIMinfo zu einem Stichtag zurück
    ''' </summary>
    ''' <param name="Date">Datum</param>
    ''' <returns>Datenstruktur-AddDaten1</returns>
    Public Function GetItemOfData(ByVal [Date] As Date) As TmxPersonAddData01
        Dim ColThis As TmxPersonAddData01Col = Me
        Try
            GetItemOfData = Nothing
            [Date] = [Date].Date ' wg. der Ausführung ohne Rücksicht auf Zeit
            For Each item As TmxPersonAddData01 In ColThis
                If Not item.IsDeleted And [Date] >= item.DteVon And [Date] <= item.DteBis Then
                    GetItemOfData = item
                    Exit For
                End If
            Next
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Ermittelt den Status eines Chiefs (ist er noch aktiv??)
    ''' </summary>
    ''' <param name="Date">Datum</param>
    ''' <returns>Zutreffender Status</returns>
    Public Function GetStateOfChiefAtDate(ByVal [Date] As Date) As Boolean
        Try
            Return Me.GetItemOfData([Date]).IsUntern
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Ermittelt den zugehörigen MinKmTarif zu einem bestmmten Datum
    ''' </summary>
    ''' <param name="Date">Datum</param>
    ''' <returns>Zutreffenener angezeigter MinKmTarif</returns>
    Public Function GetKmToRateAtDate(ByVal [Date] As Date) As Decimal
        Try
            Return Me.GetItemOfData([Date]).MinKmSchn
        Catch ex As Exception
            Return 0D
        End Try
    End Function
    ''' <summary>Ermittelt die Personenabschlagszahlung zu einem bestimmten Datum</summary>
    ''' <param name="Date">Datum</param>
    ''' <param name="Value">Value (via Ref)</param>
    ''' <param name="IsAdvPaymNetto">True; wenn Netto-IstWert</param>
    ''' <param name="PaymType">Abschlagsart</param>
    ''' <returns>Erfolg der Operation</returns>
    Public Function GetFeeAdvPayAtDate(ByVal [Date] As Date, ByRef Value As Decimal, ByRef IsAdvPaymNetto As Boolean, ByRef PaymType As Integer) As Boolean
        Try
            Dim item As TmxPersonAddData01
            item = Me.GetItemOfData([Date])
            If item Is Nothing Then Return False 'Kein Wert
            With item
                Value = .Abschlag : IsAdvPaymNetto = .IsAbschlgNetto : PaymType = .AbschlagTyp
            End With
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>Serialisiert die Daten in einem TLV-Stream </summary>
    ''' <param name="IsOk">Erfolg der Operation</param>
    ''' <returns>Byte-Array</returns>
    <TmxInternalToTlv()> _
    Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
        Dim ColThis As TmxPersonAddData01Col = Me
        Dim MS As MemoryStream = Nothing
        Try
            MS = New MemoryStream : IsOk = True
            Dim ByteLen As UInt32 = 0 'Gesamtlänge des Substreams zunächst auf 0 setzen (wird später ermittelt)
            MS.Write(BitConverter.GetBytes(cTAGID), 0, 4)
            MS.Write(BitConverter.GetBytes(ByteLen), 0, 4)
            MS.WriteByte(&H8F) 'Tag-ID im TLV-Header = Collection (ARRAY)
            Dim BU As Byte() = Nothing
            For Each rec As TmxPersonAddData01 In ColThis
                BU = TmxTlvHandler.ToTlv(rec, False)
                If BU IsNot Nothing AndAlso BU.Length > 0 Then MS.Write(BU, 0, BU.Length) : _
                ByteLen += BU.Length
            Next
            MS.Position = 4 : MS.Write(BitConverter.GetBytes(ByteLen), 0, 4)
            Return MS.ToArray
        Catch ex As Exception
            IsOk = False : Return Nothing
        Finally
            If MS IsNot Nothing Then MS.Close() : MS.Dispose()
        End Try
    End Function
    ''' <summary>Serialisiert die Daten von einem TLV-Stream </summary>
    ''' <param name="Data">Byte-Array</param>
    ''' <returns>Erfolg der Operation</returns>
    <TmxInternalFromTlv()> _
    Private Function FromTlv(ByVal Data As Byte()) As Boolean
        Dim MS As MemoryStream = Nothing
        Try
            MS = New MemoryStream(Data)
            Dim bOk As Boolean
            Dim ID32 As Integer : Dim bu As Byte() = New Byte(3) {} : Dim ByteLen As UInt32
            MS.Read(bu, 0, 4) : ID32 = BitConverter.ToInt32(bu, 0) : ID32 = ID32 And &HFFFFFF
            If ID32 <> cTAGID Then Throw New TmxTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", ID32, cTAGID)
            If MS.Read(bu, 0, 4) < 4 Then Throw New EndOfStreamException()
            ByteLen = BitConverter.ToUInt32(bu, 0)
            If CLng(ByteLen) > 0 Then
                ReDim bu(CInt(ByteLen) - 1)
                MS.Position = 9 'Tag + Laenge + Teilkopf des Collectiontags auslassen
                If MS.Read(bu, 0, bu.Length) < bu.Length Then Throw New EndOfStreamException()
            End If
            Dim KsTlvCol As ObleZa.Common.DAP.TlvBinary.KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx) = _
                New ObleZa.Common.DAP.TlvBinary.KsTlvBinNativeTypeFactory(bu).AnalyseData(bOk)
            If Not bOk Then Throw New TmxTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")
            For Each info As ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx In KsTlvCol
                Select Case info.TagID
                    Case 198656 ' = &H30800
                        Dim obj1 As New TmxPersonAddData01 : TmxTlvHandler.FromTlv(bu, info, CObj(obj1)) : Me.Add(obj1)
                End Select
            Next
            Return True
        Catch ex As Exception
            Return False
        Finally
            If MS IsNot Nothing Then MS.Close() : MS.Dispose()
        End Try
    End Function
    ''' <summary>Füllt Objektdaten aus einem Row-Set wieder rein</summary>
    ''' <param name="RowSet">Row-Set</param>
    ''' <returns>Erfolg der Operation</returns>
    Public Function FromKsRowSet(ByVal RowSet As KsDataRowSet) As Boolean
        Try
            Me.Clear() 'Vorsichtshalber zunächst alle Einträge entfernen
            Dim Rec As TmxPersonAddData01 = Nothing
            For i As Integer = 1 To RowSet.RowCount
                Rec = New TmxPersonAddData01
                If Rec.SetKsRowData(RowSet.Row(i)) Then Me.Add(Rec) Else Return False
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>Wandelt das Col in ein KsRowSet1 um</summary>
    ''' <param name="RowSet">Referenz auf das Zielobjekt</param>
    ''' <param name="RowSetName">Anzeigename des Rowsets</param>
    ''' <returns>Erfolg der Operation</returns>
    Public Overloads Function ToKsRowSet(ByRef RowSet As KsDataRowSet, ByVal RowSetName As String) As Boolean
        Dim ColThis As TmxPersonAddData01Col = Me
        Try
            If RowSet Is Nothing Then RowSet = New KsDataRowSet
            If Not String.IsNullOrEmpty(RowSetName) Then RowSet.RowSetName = RowSetName.Trim
            Dim RowOrig As KsDataRow = Nothing
            For Each Rec As TmxPersonAddData01 In ColThis
                If Rec.GetKsRowData(RowOrig) Then
                    If Not RowSet.AddRow(RowOrig) Then Return False
                End If
            Next
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Klont das Objekt
    ''' </summary>
    ''' <returns>Klon</returns>
    Public Function MyClone() As TmxPersonAddData01Col
        SyncLock _thrdObj
            Try
                Dim BF As New BinaryFormatter()
                Dim ColClone As TmxPersonAddData01Col
                Dim MS As New MemoryStream()
                BF.Serialize(MS, Me)
                MS.Position = 0
                ColClone = CType(BF.Deserialize(MS), TmxPersonAddData01Col)
                Return ColClone
            Catch ex As Exception
                Return Nothing
            End Try
        End SyncLock
    End Function
    ''' <summary>Klont das Objekt und liefert eine Base64-Kodierte Daten zurück</summary>
    ''' <returns>Base64-Kodierte Daten</returns>
    Public Function MyCloneStrB64() As String
        SyncLock _thrdObj
            Try
                Dim BF As New BinaryFormatter()
                Dim MS As New MemoryStream()
                BF.Serialize(MS, Me)
                MS.Position = 0
                Return Convert.ToBase64String(MS.ToArray)
            Catch ex As Exception
                Return String.Empty
            End Try
        End SyncLock
    End Function
    ''' <summary>Klient ein Objekt per Deserialisierung</summary>
    ''' <param name="DataB64">Base64-Kodierte Daten</param>
    ''' <returns>Geklontes Objekt</returns>
    Public Shared Function Deserial(ByVal DataB64 As String) As TmxPersonAddData01Col
        Try
            Return Deserial(New MemoryStream(Convert.FromBase64String(DataB64)))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>Klient ein Objekt per Deserialisierung</summary>
    ''' <param name="Data">Byte-Array</param>
    ''' <returns>Geklontes Objekt</returns>
    Public Shared Function Deserial(ByVal Data As Byte()) As TmxPersonAddData01Col
        Try
            Return Deserial(New MemoryStream(Data))
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>Klient ein Objekt per Deserialisierung</summary>
    ''' <param name="MS">Memory-Stream</param>
    ''' <returns>Geklontes Objekt</returns>
    Public Shared Function Deserial(ByVal MS As MemoryStream) As TmxPersonAddData01Col
        Try
            Dim BF As New BinaryFormatter()
            BF.Binder = New TmxPersonItem.PersonalBinder
            MS.Position = 0 : Return CType(BF.Deserialize(MS), TmxPersonAddData01Col)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    ''' <summary>
    ''' Sortiert die Col nach dem Datum
    ''' </summary>
    Public Class SortAddDataByDate
        Implements IComparer(Of TmxPersonAddData01)
        ''' <summary>Sortierrichtung - False; aufsteigend, True; absteigend</summary>
        Private _SortDesc As Boolean = False
        ''' <summary>
        ''' CTor
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' Sortiert die Col einsteigend
        ''' True, wenn absteigend sortiert
        ''' </summary>
        Public Sub New(ByVal SortDesc As Boolean)
            _SortDesc = SortDesc
        End Sub
        ''' <summary>Gibt den Sortierwert zurück</summary>
        ''' <param name="x">Verwandes ByVal1 objekt1</param>
        ''' <param name="y">Verwandes ByVal2 objekt2</param>
        ''' <returns>Sortiererglleich</returns>
        Public Function Compare(ByVal x As TmxPersonAddData01, ByVal y As TmxPersonAddData01) As Integer Implements System.Collections.Generic.IComparer(Of TmxPersonAddData01).Compare
            Dim i As Integer = 0
            If x Is Nothing Then
                'Wenn Object1 = Nothing dann rest egal oder r gleich, wenn auch y = nothing
                i = If(y Is Nothing, 0, -1)
            Else
                'Wenn Object1 <> Nothing dann OK wenn y <> Nothing
                If y Is Nothing Then
                    i = +1 'Rest egal, wenn y = nothing
                Else 'Nun ist keines von beiden Nothing, also vergleichen und zurückgeben
                    With y.DteVon
                        If .CompareTo(x.DteVon) > 0 Then i = -1 Else If .CompareTo(x.DteVon) = 0 Then i = 0 Else If .CompareTo(x.DteVon) < 0 Then i = +1
                    End With
                End If
            End If
            If _SortDesc Then i *= -1
            Return i
        End Function
    End Class
End Class
End Namespace
