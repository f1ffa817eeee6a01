Namespace Licences
    ''' <summary> Collection von Lizenz-Elementen </summary>
    ''' <remarks></remarks>
    <Serializable()> _
    Public Class TmxLicenceCol
        Inherits CollectionBase
        Private Const cTAGID As Integer = 201728
        Private _thrdObj As New Object              ' Um Thread-sicher zu machen

        ''' <summary> Licence-Item hinzufügen </summary>
        ''' <param name="LicenceItem">Licence-Item</param>
        ''' <returns>True bei Erfolg</returns>
        ''' <remarks></remarks>
        Public Function Add(ByVal LicenceItem As TmxLicenceItem) As Boolean
            Try
                List.Add(LicenceItem)
                Return True
            Catch ex As Exception
                ' Do NOT handle exception here
                Return False
            End Try
        End Function

        ''' <summary> Lizenz entfernen </summary>
        ''' <param name="LicenceItem">Lizenz-Element</param>
        ''' <returns>True bei Erfolg</returns>
        ''' <remarks></remarks>
        Public Function Remove(ByVal LicenceItem As TmxLicenceItem) As Boolean
            Try
                List.Remove(LicenceItem)
                Return True
            Catch ex As Exception
                ' Do NOT handle exception here
                Return False
            End Try
        End Function

        ''' <summary> Lizenz-Element anhand Index entfernen </summary>
        ''' <param name="Index">Index</param>
        ''' <returns>True bei Erfolg</returns>
        ''' <remarks></remarks>
        Public Function Remove(ByVal Index As Integer) As Boolean
            Try
                List.RemoveAt(Index)
                Return True
            Catch ex As Exception
                ' Do NOT handle exception here
                Return False
            End Try
        End Function

        ''' <summary> Lizenz-Element anhand Index abfragen </summary>
        ''' <param name="Index">Index</param>
        ''' <returns>Lizenz-Element oder NOTHING im Fehlerfall</returns>
        ''' <remarks></remarks>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As TmxLicenceItem
            Get
                Try
                    Return CType(List.Item(Index), TmxLicenceItem)
                Catch ex As Exception
                    ' Do NOT handle exception here
                    Return Nothing
                End Try
            End Get
        End Property

        ''' <summary> TLV-Daten erzeugen </summary>
        ''' <param name="IsOk">Wird im Fehlerfall auf FALSE gesetzt</param>
        ''' <returns>TLV-Daten oder NOTHING im Fehlerfall</returns>
        ''' <remarks></remarks>
        <TlvHandling.TmxInternalToTlvAttribute()> _
        Private Function ToTlv(ByRef IsOk As Boolean) As Byte()
            Dim MS As IO.MemoryStream = Nothing
            Dim mTlvData() As Byte
            Dim mDWData As UInt32
            Try
                MS = New IO.MemoryStream
                IsOk = True
                ' Die MetaTags einschreiben
                mDWData = 0
                Call MS.Write(BitConverter.GetBytes(Weltenor.Common.DataAcc.DataTransportClasses.Licences.TmxLicenceCol.cTAGID), 0, 4)
                Call MS.Write(BitConverter.GetBytes(mDWData), 0, 4)
                ' Die Fremdklasse
                MS.WriteByte(143)
                ' Nun die einzelnen Klassen serialisieren
                mTlvData = Nothing
                For Each mIt As Weltenor.Common.DataAcc.DataTransportClasses.Licences.TmxLicenceItem In Me
                    mTlvData = TlvHandling.TmxTlvHandler.ToTlv(mIt, False)
                    If mTlvData IsNot Nothing Then
                        If mTlvData.Length > 0 Then
                            Call MS.Write(mTlvData, 0, mTlvData.Length)
                            mDWData += CType(mTlvData.Length, UInt32)
                        End If
                    End If
                Next
                ' Die TLV-Länge aktualisieren
                MS.Position = 4
                Call MS.Write(BitConverter.GetBytes(mDWData), 0, 4)
                ' Band fertig!
                Return MS.ToArray()
            Catch ex As Exception
                ' Do NOT handle exception here
                IsOk = False
                Return Nothing
            Finally
                If MS IsNot Nothing Then
                    MS.Close() : MS.Dispose()
                    MS = Nothing
                End If
            End Try
        End Function

        ''' <summary> TLV-Klasse aus Daten anlegen </summary>
        ''' <param name="Data">TLV-Daten</param>
        ''' <returns>True bei Erfolg</returns>
        ''' <remarks></remarks>
        <TlvHandling.TmxInternalFromTlvAttribute()> _
        Private Function FromTlv(ByVal Data() As Byte) As Boolean
            Dim MS As IO.MemoryStream = Nothing
            Dim mTagID As Integer
            Dim mDataLen As UInt32
            Dim mBuff32() As Byte
            Dim mInfClass As ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx
            Dim mItemCol As ObleZa.Common.DAP.TlvBinary.KsGenericCollection(Of ObleZa.Common.DAP.TlvBinary.KsTlvBinInfoEx)
            Dim mIsOk As Boolean
            Dim mLicenceItem As TmxLicenceItem
            Dim mObjRef As Object
            Try
                MS = New IO.MemoryStream(Data)
                ReDim mBuff32(3)
                ' Die TagID einlesen
                Call MS.Read(mBuff32, 0, 4) : mTagID = BitConverter.ToInt32(mBuff32, 0)
                mTagID = mTagID And &HFFFFFF
                ' Stimmt die TagID?
                If mTagID <> TmxLicenceCol.cTAGID Then
                    Throw New TlvHandling.QuavitoTlvInvalidTagIDException("Übergebene TagID paßt nicht zur geforderten TagID", mTagID, TmxLicenceCol.cTAGID)
                End If
                ' Die Datenlänge einlesen
                Call MS.Read(mBuff32, 0, 4) : mDataLen = BitConverter.ToUInt32(mBuff32, 0)
                ' Hat die TagID Daten?
                If mDataLen > 0 Then
                    ' TLV-Daten einlesen
                    ReDim mBuff32(CInt(mDataLen) - 1)
                    MS.Position = 9
                    Call MS.Read(mBuff32, 0, mBuff32.Length)
                End If
                ' TLV-Daten analysieren
                Dim mTlvFact As New ObleZa.Common.DAP.TlvBinary.KsTlvBinNativeTypeFactory(mBuff32)
                mItemCol = mTlvFact.AnalyseData(mIsOk)
                If Not mIsOk Then Throw New TlvHandling.QuavitoTlvGeneralException("Fehler bei der Analyse der TLV-Strukturen", "TmxCommItemCol.FromTLV")
                ' In der Item-Col befinden sich die einzelnen Banddaten
                ' - Licence (=201472)
                For Each mInfClass In mItemCol
                    Select Case mInfClass.TagID
                        Case 201472
                            mLicenceItem = New TmxLicenceItem : mObjRef = mLicenceItem
                            Call TlvHandling.TmxTlvHandler.FromTlv(mBuff32, mInfClass, mObjRef)
                            Call Me.Add(mLicenceItem)
                    End Select
                Next
                ' Fertig, raus!
                Return True
            Catch ex As Exception
                ' Do NOT handle exception here
                Return False
            Finally
                If MS IsNot Nothing Then
                    MS.Close() : MS.Dispose()
                    MS = Nothing
                End If
            End Try
        End Function

        ''' <summary> Klone der Klasse abrufen </summary>
        ''' <returns>Klone der Klasse, bei Fehler NOTHING</returns>
        ''' <remarks></remarks>
        Public Function MyClone() As TmxLicenceCol
            SyncLock _thrdObj
                Try
                    ' Formatter erzeugen
                    Dim BFormat As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim mMS As New IO.MemoryStream
                    ' Klasse serialisieren
                    BFormat.Serialize(mMS, Me)
                    ' Und wieder deserialisieren (Klonen)
                    mMS.Position = 0 ' Position auf Anfang setzen, dann deserialisieren
                    Return DirectCast(BFormat.Deserialize(mMS), TmxLicenceCol)
                Catch ex As Exception
                    ' Do NOT handle exception here
                    Return Nothing
                End Try
            End SyncLock
        End Function

        ''' <summary> Klone der Klasse abrufen (Rückgabewert als Base64-String) </summary>
        ''' <returns>Klone der Klasse, bei Fehler EMPTY</returns>
        ''' <remarks></remarks>
        Public Function MyCloneStrB64() As String
            SyncLock _thrdObj
                Try
                    ' Formatter erzeugen
                    Dim BFormat As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                    Dim mMS As New IO.MemoryStream
                    ' Klasse serialisieren
                    BFormat.Serialize(mMS, Me)
                    ' Und in Base64-String wandeln
                    mMS.Position = 0
                    Return Convert.ToBase64String(mMS.ToArray)
                Catch ex As Exception
                    ' Do NOT handle exception here
                    Return String.Empty
                End Try
            End SyncLock
        End Function

        ''' <summary> Klasse aus Base64-String generieren (Deserialisieren) </summary>
        ''' <param name="DataB64">Binärdaten im Base64-String-Format</param>
        ''' <returns>Klasse im Erfolgsfall, bei Fehler NOTHING</returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal DataB64 As String) As TmxLicenceCol
            Try
                Return Deserial(New IO.MemoryStream(Convert.FromBase64String(DataB64)))
            Catch ex As Exception
                ' Do NOT handle exception here
                Return Nothing
            End Try
        End Function

        ''' <summary> Klasse aus Binärdaten generieren (Deserialisieren) </summary>
        ''' <param name="Data">Binärdaten</param>
        ''' <returns>Klasse im Erfolgsfall, bei Fehler NOTHING</returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal Data() As Byte) As TmxLicenceCol
            Try
                Return Deserial(New IO.MemoryStream(Data))
            Catch ex As Exception
                ' Do NOT handle exception here
                Return Nothing
            End Try
        End Function

        ''' <summary> Klasse aus Memory-Stream generieren (Deserialisieren) </summary>
        ''' <param name="MS">Memory-Stream (Beachte - die Position wird auf 0 gesetzt!)</param>
        ''' <returns>Klasse im Erfolgsfall, bei Fehler NOTHING</returns>
        ''' <remarks></remarks>
        Public Shared Function Deserial(ByVal MS As IO.MemoryStream) As TmxLicenceCol
            Try
                ' Formatter erzeugen
                Dim BFormat As New Runtime.Serialization.Formatters.Binary.BinaryFormatter
                ' Band deserialisieren
                MS.Position = 0
                Return CType(BFormat.Deserialize(MS), TmxLicenceCol)
            Catch ex As Exception
                ' Do NOT handle exception here
                Return Nothing
            End Try
        End Function
    End Class
End Namespace
