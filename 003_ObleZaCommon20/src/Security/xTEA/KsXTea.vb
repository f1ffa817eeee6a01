Imports System.IO
Imports System.Security.Cryptography

Namespace Security.xTEA

    ''' <summary>
    ''' Basisklasse, welche bei der Erstellung von KsXTea als Basis dient und die von ihr ableitenden  Klassen vererbt werden können.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class KsXTEAcryptBase

        Private cStandardDelta As UInt32 = &H9E3779B9UL

        Private cStandardRounds As UInt32 = cTdiRounds

        Private Const UpperBits64 As UInt64 = &H7FFFFFFF00000000UL
        Private Const LowerBits64 As UInt64 = &HFFFFFFFFUL
        'StandardRounds für TEA / XTEA
        Private Const cTdiRounds As UInt32 = 32UI

        Protected _LastExcpt As Exception = Nothing

        Protected _Key() As UInt32 = {0, 0, 0, 0}

        Protected _xTEArounds As UInt32 = cStandardRounds
        Private _xTEAdelta As UInt32 = cStandardDelta

        ''' <summary>
        ''' Liefere die letzte aufgetretene Exception, sofern vorhanden.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property LastException() As Exception
            Get
                Return _LastExcpt
            End Get
        End Property

        ''' <summary>
        ''' Liefere -TRUE-, wenn eine letzte Exception vorliegt.
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public ReadOnly Property HasException() As Boolean
            Get
                Return _LastExcpt IsNot Nothing
            End Get
        End Property

        ''' <summary>
        ''' Der 128bit-Schlüssel, welchen die Klasse bei der Verschlüsselung von Daten anwendet, bzw. auch
        ''' zur Entschlüsselung wieder braucht. Der Schlüssel wird als "Array of UInt32" mit 4 Elementen interpretiert,
        ''' was nach Aufruf der zuständigen Konvertierungs-Funktionen den Schlüssel auf ein Byte-Array
        ''' von 16 Elementen abbildet.
        ''' </summary>
        ''' <value>Ein Array aus 4 Elementen.</value>
        ''' <returns>Ein Array aus 4 Elementen, welches den Schlüssel enthält, oder Einträge mit 0, sofern der Wert nicht initialisiert wurde.</returns>
        ''' <remarks>Lt. Definition handelt es sich um einen "128bit key", der als 4x32bit Integer-Array dargestellt wird. Die Klasse stellt
        ''' Hilfsfunktionen zur Verfügung, welche bei der Konvertierung dieses Array (Key) in einen Stringwert mit Base64-Kodierung und
        ''' entsprechend zurück bei der Konvertierung aus einem Base64-kodierten String in ein Array (Key) arbeiten. Die Routinen
        ''' beziehen die Daten hierbei als Little-Endian Folge (von links nach rechts, mit absteigenden
        ''' Adressen, letztes/wertniedrigstes Byte zuerst).</remarks>
        Public Property Key() As UInt32()
            Get
                Return _Key
            End Get
            Set(ByVal value As UInt32())
                If value Is Nothing Then
                    _Key = {0, 0, 0, 0}
                ElseIf value.Length <> 4 Then
                    Throw New ArgumentException("Schlüssel hat eine verkehrte Länge (" & value.Length.ToString & " Elemente), gefordert sind 4", "value")
                Else
                    _Key = value
                End If
            End Set
        End Property

        ''' <summary>
        ''' Das Delta für den TEA/xTEA-Algorithmus. Normalerweise sollte man diesen Wert nicht ändern <b>müssen</b>, jedoch besteht ggf.
        ''' die Möglichkeit, dies aus Sicherheitsgründen zu tun. Ein ungültiger Wert führt dazu, dass bei der nächsten Ver- oder Entschlüsselung
        ''' wieder zum Standardwert zurückgekehrt wird (entspricht &h9E3779B9).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property xTeaDelta() As UInt32
            Get
                Return _xTEAdelta
            End Get
            Set(ByVal value As UInt32)
                If value = 0 Then
                    '0 ist ungültig.
                    'Daher hier abfangen und Default laden.
                    value = cStandardDelta
                End If
                _xTEAdelta = value
            End Set
        End Property


        ''' <summary>
        ''' Die Umdrehungszahl für den TEA/xTEA-Algorithmus. Normalerweise sollte man diesen Wert nicht ändern <b>müssen</b>, jedoch
        ''' bietet sich hier ggf. die Möglichkeit, dies aus Sicherheitsgründen zu tun. Ein ungültiger Wert führt dazu, dass bei der
        ''' nächsten Ver- oder Entschlüsselung wieder zum Standardwert zurückgekehrt wird (entspricht 32).
        ''' </summary>
        ''' <value></value>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Property xTeaRounds() As UInt32
            Get
                Return _xTEArounds
            End Get
            Set(ByVal value As UInt32)
                If value < 16 Then
                    '0..15 ist ungültig.
                    'Daher hier abfangen und Default laden.
                    value = cStandardRounds
                End If
                _xTEArounds = value
            End Set
        End Property

        ''' <summary>
        ''' Konvertiere einen Base64-kodierten String in ein Array aus UInt32-Werten.
        ''' </summary>
        ''' <param name="KeyB64">Der Base64-kodierte Schlüsselwert.</param>
        ''' <returns>Ein Array aus vier Elementen, welches den Schlüssel enhält, oder ein Array mit Länge Null, sofern ein Fehler auftrat.
        ''' Im Fehlerfall wird die letzte aufgetretene Exception in der Klassen-Property <see cref="LastException" /> hinterlegt.</returns>
        ''' <remarks></remarks>
        Public Function KeyFromStrB64_Uint(ByVal KeyB64 As String) As UInt32()
            Try
                _LastExcpt = Nothing
                Dim sData() As Byte = Convert.FromBase64String(KeyB64)
                If sData.Length <> (4 * 4) Then Throw New ArgumentException("Ungültige Datenlänge! Bytes vorhanden: " & sData.Length.ToString & ", Bytes gefordert: 16", "KeyB64")
                Dim nRet(3) As UInt32
                For n As Int32 = 0 To 3
                    nRet(n) = BitConverter.ToUInt32(sData, n * 4)
                Next
                Return nRet
            Catch ex As Exception
                _LastExcpt = ex
                Return {}
            End Try
        End Function

        ''' <summary>
        ''' Konvertiere einen Base64-kodierten String in ein Array aus Int32-Werten.
        ''' </summary>
        ''' <param name="KeyB64">Der Base64-kodierte Schlüsselwert.</param>
        ''' <returns>Ein Array aus vier Elementen, welches den Schlüssel enthält, oder ein Array mit Länge Null, sofern ein Fehler auftrat.
        ''' Im Fehlerfall wird die letzte aufgetretene Exception in der Klassen-Property <see cref="LastException" /> hinterlegt.</returns>
        ''' <remarks></remarks>
        Public Function KeyFromStrB64_Int(ByVal KeyB64 As String) As Int32()
            Try
                _LastExcpt = Nothing
                Dim sData() As Byte = Convert.FromBase64String(KeyB64)
                If sData.Length <> (4 * 4) Then Throw New ArgumentException("Ungültige Datenlänge! Bytes vorhanden: " & sData.Length.ToString & ", Bytes gefordert: 16", "KeyB64")
                Dim nRet(3) As Int32
                For n As Int32 = 0 To 3
                    nRet(n) = BitConverter.ToInt32(sData, n * 4)
                Next
                Return nRet
            Catch ex As Exception
                _LastExcpt = ex
                Return {}
            End Try
        End Function

        ''' <summary>
        ''' Konvertiere einen Schlüsselwert (Array aus Int32) in ein Byte-Array mit Little-Endian Folge.
        ''' </summary>
        ''' <param name="Key">Der Array aus vier Int32-Werten, welche den Schlüssel enthalten.</param>
        ''' <returns>Ein Byte-Array der Länge 16, welches den Schlüssel enthält, oder ein Array mit Länge Null, sofern ein Fehler auftrat.
        ''' Im Fehlerfall wird die letzte aufgetretene Exception in der Klassen-Property <see cref="LastException" /> hinterlegt.</returns>
        ''' <remarks></remarks>
        Public Function KeyToBytes(ByVal Key() As Int32) As Byte()
            Try
                _LastExcpt = Nothing
                If Key.Length <> 4 Then
                    Throw New ArgumentException("Schlüssel hat eine verkehrte Länge (" & Key.Length.ToString & " Elemente), gefordert sind ""3""", "Key")
                End If
                Dim oMs As New MemoryStream
                Dim oBw As New BinaryWriter(oMs)
                Dim nLower As Int32 = Key.GetLowerBound(0)
                For n As Int32 = nLower To Key.GetUpperBound(0)
                    oBw.Write(Key(n - nLower))
                Next
                KeyToBytes = oMs.ToArray
                oMs.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                KeyToBytes = {}
            End Try
        End Function

        ''' <summary>
        ''' Konvertiere einen Schlüsselwert (Array aus UInt32) in ein Byte-Array mit Little-Endian Folge.
        ''' </summary>
        ''' <param name="Key">Der Array aus vier UInt32-Werten, welche den Schlüssel enthalten.</param>
        ''' <returns>Ein Byte-Array der Länge 16, welches den Schlüssel enthält, oder ein Array mit Länge Null, sofern ein Fehler auftrat.
        ''' Im Fehlerfall wird die letzte aufgetretene Exception in der Klassen-Property <see cref="LastException" /> hinterlegt.</returns>
        ''' <remarks></remarks>
        Public Function KeyToBytes(ByVal Key() As UInt32) As Byte()
            Try
                _LastExcpt = Nothing
                If Key.Length <> 4 Then
                    Throw New ArgumentException("Schlüssel hat eine verkehrte Länge (" & Key.Length.ToString & " Elemente), gefordert sind ""3""", "Key")
                End If
                Dim oMs As New MemoryStream
                Dim oBw As New BinaryWriter(oMs)
                Dim nLower As Int32 = Key.GetLowerBound(0)
                For n As Int32 = nLower To Key.GetUpperBound(0)
                    oBw.Write(Key(n - nLower))
                Next
                KeyToBytes = oMs.ToArray
                oMs.Dispose()
            Catch ex As Exception
                _LastExcpt = ex
                KeyToBytes = {}
            End Try
        End Function

        ''' <summary>
        ''' Konvertiere einen Schlüsselwert (Array aus Int32) in einen Base64-kodierten String.
        ''' </summary>
        ''' <param name="Key">Der Array aus vier Int32-Werten, welche den Schlüssel enthalten.</param>
        ''' <returns>Den Base64-kodierten String, welcher den Schlüssel enthält, oder einen Null-String, sofern ein Fehler auftrat.
        ''' Im Fehlerfall wird die letzte aufgetretene Exception in der Klassen-Property <see cref="LastException" /> hinterlegt.</returns>
        ''' <remarks></remarks>
        Public Function KeyToString(ByVal Key() As Int32) As String
            Try
                _LastExcpt = Nothing
                If Key.Length <> 4 Then
                    Throw New ArgumentException("Schlüssel hat eine verkehrte Länge (" & Key.Length.ToString & " Elemente), gefordert sind ""3""", "Key")
                End If
                Return Convert.ToBase64String(KeyToBytes(Key))
            Catch ex As Exception
                _LastExcpt = ex
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Konvertiere einen Schlüsselwert (Array aus UInt32) in einen Base64-kodierten String.
        ''' </summary>
        ''' <param name="Key">Der Array aus vier UInt32-Werten, welche den Schlüssel enthalten.</param>
        ''' <returns>Den Base64-kodierten String, welcher den Schlüssel enthält, oder einen Null-String, sofern ein Fehler auftrat.
        ''' Im Fehlerfall wird die letzte aufgetretene Exception in der Klassen-Property <see cref="LastException" /> hinterlegt.</returns>
        ''' <remarks></remarks>
        Public Function KeyToString(ByVal Key() As UInt32) As String
            Try
                _LastExcpt = Nothing
                If Key.Length <> 4 Then
                    Throw New ArgumentException("Schlüssel hat eine verkehrte Länge (" & Key.Length.ToString & " Elemente), gefordert sind ""3""", "Key")
                End If
                Return Convert.ToBase64String(KeyToBytes(Key))
            Catch ex As Exception
                _LastExcpt = ex
                Return String.Empty
            End Try
        End Function

        ''' <summary>
        ''' Konvertiere die Bit-Folge eines Wertes vom Typ UInt32 in einen Int32 Wert und lasse es als solchen gelten.
        ''' </summary>
        ''' <param name="Value">Der Ausgangswert.</param>
        ''' <returns>Der berechnete Wert.</returns>
        ''' <remarks></remarks>
        Public Function Uint32ToInt32(ByVal Value As UInt32) As Int32
            Return BitConverter.ToInt32(BitConverter.GetBytes(Value), 0)
        End Function

        ''' <summary>
        ''' Konvertiere die Bit-Folge eines Wertes vom Typ Int32 in einen UInt32 Wert und lasse es als solchen gelten.
        ''' </summary>
        ''' <param name="Value">Der Ausgangswert.</param>
        ''' <returns>Der berechnete Wert.</returns>
        ''' <remarks></remarks>
        Public Function Int32ToUInt32(ByVal Value As Int32) As UInt32
            Return BitConverter.ToUInt32(BitConverter.GetBytes(Value), 0)
        End Function

        ''' <summary>
        ''' Eine Funktion, welche ein zufälliges Byte-Array fester Länge (4 x 32bit) generiert.
        ''' </summary>
        ''' <returns>Das Array als Bytefeld (Länge: 16), oder es wird ein Feld mit Länge gleich Null zurückgeliefert, sofern ein Fehler auftrat.</returns>
        ''' <remarks></remarks>
        Public Function CreateNewRandomKeyByte() As Byte()
            Try
                Dim nKey(15) As Byte
                Using cRng As New RNGCryptoServiceProvider
                    cRng.GetBytes(nKey)
                End Using
                Return nKey
            Catch ex As Exception
                Return {}
            End Try
        End Function

        ''' <summary>
        ''' Eine Funktion, welche ein zufälliges Integerfeld fester Länge (4 x 32bit) generiert.
        ''' </summary>
        ''' <returns>Das Array als Integerfeld (Länge: 4), oder es wird ein Feld mit Länge gleich Null zurückgeliefert, sofern ein Fehler auftrat.</returns>
        ''' <remarks></remarks>
        Public Function CreateNewRandomKeyInt32() As Int32()
            Try
                Dim nData() As Byte = CreateNewRandomKeyByte()
                Dim nKey(3) As Int32
                For n As Int32 = 0 To 3
                    nKey(n) = BitConverter.ToInt32(nData, n * 4)
                Next
                Return nKey
            Catch ex As Exception
                Return {}
            End Try
        End Function

        ''' <summary>
        ''' Eine Funktion, welche ein zufälliges UInteger-Feld fester Länge (4 x 32bit) generiert.
        ''' </summary>
        ''' <returns>Das Array als UInteger-Feld (Länge: 4), oder es wird ein Feld mit Länge gleich Null zurückgeliefert, sofern ein Fehler auftrat.</returns>
        ''' <remarks></remarks>
        Public Function CreateNewRandomKeyUint32() As UInt32()
            Try
                Dim nData() As Byte = CreateNewRandomKeyByte()
                Dim nKey(3) As UInt32
                For n As Int32 = 0 To 3
                    nKey(n) = BitConverter.ToUInt32(nData, n * 4)
                Next
                Return nKey
            Catch ex As Exception
                Return {}
            End Try
        End Function

        Protected Sub Encipher(ByVal num_rounds As UInt64, ByRef v() As UInt32, ByRef k() As UInt32)
            Dim v0 As UInt64 = v(0)
            Dim v1 As UInt64 = v(1)
            Dim sum As UInt64 = 0

            Dim delta As UInt32 = _xTEAdelta

            For n As Decimal = 0 To num_rounds - 1
                v0 += (((v1 << 4) And LowerBits64) Xor (v1 >> 5)) + v1 Xor sum + k(sum And 3)
                v0 = v0 And LowerBits64
                sum = sum + delta
                sum = sum And LowerBits64
                v1 += (((v0 << 4) And LowerBits64) Xor (v0 >> 5)) + v0 Xor sum + k((sum >> 11) And 3)
                v1 = v1 And LowerBits64
            Next n

            v(0) = CType(v0, UInt32)
            v(1) = CType(v1, UInt32)
        End Sub


        Protected Sub Decipher(ByVal num_rounds As UInt64, ByRef v() As UInt32, ByRef k() As UInt32)
            Dim v0 As Int64 = v(0)
            Dim v1 As Int64 = v(1)
            Dim sum As UInt64
            Dim delta As UInt32 = _xTEAdelta

            sum = delta * num_rounds

            For n As Decimal = 0 To num_rounds - 1
                v1 += UpperBits64
                v1 -= ((((v0 << 4) And LowerBits64) Xor (v0 >> 5)) + v0) Xor (sum + k(sum >> 11 And 3))
                ' -- v1 bei Konvertierung zurued auf 32 bit truncieren
                v1 = v1 And LowerBits64   '-- ggf. cut auf 32 bit, damit unten runterzaehlen darauf ausgerichtet werden kann
                ' --    Mask setzen, da im Original die Überschreitung der 32bit vorkommen kann, bei BE-Vorzeichen werden
                ' --    die v0 ggf. DEUTLICH negativ und die Werte gehen verloren. Das ergbt im Original eine un-
                ' --    eindeutige Konvertierung, da NICHT der Input-Wert erzielt wird. Verhindere durch Truncierung
                ' --    des Wertes bei der Bit-Verschiebung
                sum = sum + UpperBits64
                sum = sum - delta
                sum = sum And LowerBits64
                v0 += UpperBits64
                v0 -= ((((v1 << 4) And LowerBits64) Xor (v1 >> 5)) + v1) Xor (sum + k(sum And 3))
                v0 = v0 And LowerBits64  '-- aus gleichem Grund wie oben
            Next n

            v(0) = CUInt(v0)
            v(1) = CUInt(v1)
        End Sub

    End Class

    ''' <summary>
    ''' Klasse, welche die Ver- und Entschlüsselung von Daten per <u>x</u>TEA implementiert.
    ''' </summary>
    Public Class KsXTEAcrypt
        Inherits KsXTEAcryptBase

        ''' <summary>
        ''' Führe xTEA-Verschlüsselung auf einem Bytefeld durch. Das Ergebnis <u>überschreibt</u> die Daten im übergegebenen Array,
        ''' daher sollte auch die Parameterübergabe per Referenz erfolgen. 
        ''' Bei dieser Funktion wird die Datenlänge verbindlich mit "8" Bytes als Vielfaches angenommen.
        ''' </summary>
        ''' <param name="Crypt">Gib -True- zur Verschlüsselung und -False- zur Entschlüsselung an. Bitte beachten: Es können nur solche Daten XTEA-entschlüsselt werden, welche mit XTEA verschlüsselt wurden!</param>
        ''' <param name="Data">Die zu verarbeitenden Daten.</param>
        ''' <returns>-True- im Erfolgsfall oder -False-, sofern ein Fehler auftrat.</returns>
        ''' <remarks></remarks>
        Public Function xTeaCrypt(ByRef Data() As Byte, ByVal Crypt As Boolean) As Boolean
            Try
                xTeaCrypt = True
                _LastExcpt = Nothing
                If (Data.Length Mod 8) <> 0 Then Throw New ArgumentException("Datenfeld hat eine ungültige Länge!", "Data")
                Dim nLower As Int32 = Data.GetLowerBound(0)
                Dim nData(1) As UInt32
                For n As Int32 = nLower To Data.GetUpperBound(0) Step 8
                    nData(0) = BitConverter.ToUInt32(Data, n)
                    nData(1) = BitConverter.ToUInt32(Data, n + 4)
                    If Crypt Then
                        Encipher(_xTEArounds, nData, _Key)
                    Else
                        Decipher(_xTEArounds, nData, _Key)
                    End If
                    Array.Copy(BitConverter.GetBytes(nData(0)), 0, Data, n, 4)
                    Array.Copy(BitConverter.GetBytes(nData(1)), 0, Data, n + 4, 4)
                Next n
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Führe xTEA-Verschlüsselung auf einem Bytefeld durch. Das Ergebnis <u>überschreibt</u> die Daten im übergegebenen Array,
        ''' daher sollte auch die Parameterübergabe per Referenz erfolgen. 
        ''' Bei dieser Funktion wird die Datenlänge (<paramref name="Count" />) verbindlich mit "8" Bytes als Vielfaches angenommen.
        ''' </summary>
        ''' <param name="Crypt">Gib -True- zur Verschlüsselung und -False- zur Entschlüsselung an. Bitte beachten: Es können nur solche Daten XTEA-entschlüsselt werden, welche mit XTEA verschlüsselt wurden!</param>
        ''' <param name="Data">Die zu verarbeitenden Daten.</param>
        ''' <returns>-True- im Erfolgsfall oder -False-, sofern ein Fehler auftrat.</returns>
        ''' <remarks></remarks>
        Public Function xTeaCrypt(ByRef Data() As Byte, ByVal StartIndex As Int32, ByVal Count As Int32, ByVal Crypt As Boolean) As Boolean
            Try
                xTeaCrypt = True
                _LastExcpt = Nothing
                If ((Count Mod 8) <> 0) Or Count < 8 Then Throw New ArgumentException("Ungültige Längenangabe!", "Count")
                If StartIndex < Data.GetLowerBound(0) Or StartIndex > (Data.GetUpperBound(0) - 7) Then Throw New ArgumentException("StartIndex außerhalb des gültigen Wertebereiches!", "StartIndex, Count")
                If (StartIndex + Count - 1) > Data.GetUpperBound(0) Then Throw New ArgumentException("Länge des Datenfeldes wird überschritten!", "StartIndex, Count")
                Dim nData(1) As UInt32
                For n As Int32 = StartIndex To StartIndex + Count - 1 Step 8
                    nData(0) = BitConverter.ToUInt32(Data, n)
                    nData(1) = BitConverter.ToUInt32(Data, n + 4)
                    If Crypt Then
                        Encipher(_xTEArounds, nData, _Key)
                    Else
                        Decipher(_xTEArounds, nData, _Key)
                    End If
                    Array.Copy(BitConverter.GetBytes(nData(0)), 0, Data, n, 4)
                    Array.Copy(BitConverter.GetBytes(nData(1)), 0, Data, n + 4, 4)
                Next n
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Führe xTEA-Verschlüsselung auf einem Array aus Int32-Werten durch. Das Ergebnis <u>überschreibt</u> die Daten im übergegebenen Array,
        ''' daher sollte auch die Parameterübergabe per Referenz erfolgen. 
        ''' Bei dieser Funktion wird die Datenlänge (<paramref name="Count" />) verbindlich mit "2" als Vielfaches angenommen.
        ''' </summary>
        ''' <param name="Crypt">Gib -True- zur Verschlüsselung und -False- zur Entschlüsselung an. Bitte beachten: Es können nur solche Daten XTEA-entschlüsselt werden, welche mit XTEA verschlüsselt wurden!</param>
        ''' <param name="Data">Die zu verarbeitenden Daten.</param>
        ''' <returns>-True- im Erfolgsfall, oder -False-, sofern ein Fehler auftrat.</returns>
        ''' <remarks></remarks>
        Public Function xTeaCrypt(ByRef Data() As Int32, ByVal StartIndex As Int32, ByVal Count As Int32, ByVal Crypt As Boolean) As Boolean
            Try
                xTeaCrypt = True
                _LastExcpt = Nothing
                If ((Count Mod 2) <> 0) Or Count < 2 Then Throw New ArgumentException("Ungültige Längenangabe!", "Count")
                If StartIndex < Data.GetLowerBound(0) Or StartIndex > (Data.GetUpperBound(0) - 1) Then Throw New ArgumentException("StartIndex außerhalb des gültigen Wertebereiches!", "StartIndex, Count")
                If (StartIndex + Count - 1) > Data.GetUpperBound(0) Then Throw New ArgumentException("Länge des Datenfeldes wird überschritten!", "StartIndex, Count")
                Dim nData(1) As UInt32
                For n As Int32 = StartIndex To StartIndex + Count - 1 Step 2
                    nData(0) = BitConverter.ToUInt32(BitConverter.GetBytes(Data(n)), 0)
                    nData(1) = BitConverter.ToUInt32(BitConverter.GetBytes(Data(n + 1)), 0)
                    If Crypt Then
                        Encipher(_xTEArounds, nData, _Key)
                    Else
                        Decipher(_xTEArounds, nData, _Key)
                    End If
                    Data(n) = BitConverter.ToInt32(BitConverter.GetBytes(nData(0)), 0)
                    Data(n + 1) = BitConverter.ToInt32(BitConverter.GetBytes(nData(1)), 0)
                Next n
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function


        ''' <summary>
        ''' Führe xTEA-Verschlüsselung auf einem Array aus UInt32-Werten durch. Das Ergebnis <u>überschreibt</u> die Daten im übergegebenen Array,
        ''' daher sollte auch die Parameterübergabe per Referenz erfolgen. 
        ''' Bei dieser Funktion wird die Datenlänge (<paramref name="Count" />) verbindlich mit "2" als Vielfaches angenommen.
        ''' </summary>
        ''' <param name="Crypt">Gib -True- zur Verschlüsselung und -False- zur Entschlüsselung an. Bitte beachten: Es können nur solche Daten XTEA-entschlüsselt werden, welche mit XTEA verschlüsselt wurden!</param>
        ''' <param name="Data">Die zu verarbeitenden Daten.</param>
        ''' <returns>-True- im Erfolgsfall, oder -False-, sofern ein Fehler auftrat.</returns>
        ''' <remarks></remarks>
        Public Function xTeaCrypt(ByRef Data() As UInt32, ByVal StartIndex As Int32, ByVal Count As Int32, ByVal Crypt As Boolean) As Boolean
            Try
                xTeaCrypt = True
                _LastExcpt = Nothing
                If ((Count Mod 2) <> 0) Or Count < 2 Then Throw New ArgumentException("Ungültige Längenangabe!", "Count")
                If StartIndex < Data.GetLowerBound(0) Or StartIndex > (Data.GetUpperBound(0) - 1) Then Throw New ArgumentException("StartIndex außerhalb des gültigen Wertebereiches!", "StartIndex, Count")
                If (StartIndex + Count - 1) > Data.GetUpperBound(0) Then Throw New ArgumentException("Länge des Datenfeldes wird überschritten!", "StartIndex, Count")
                Dim nData(1) As UInt32
                For n As Int32 = StartIndex To StartIndex + Count - 1 Step 2
                    nData(0) = Data(n)
                    nData(1) = Data(n + 1)
                    If Crypt Then
                        Encipher(_xTEArounds, nData, _Key)
                    Else
                        Decipher(_xTEArounds, nData, _Key)
                    End If
                    Data(n) = nData(0)
                    Data(n + 1) = nData(1)
                Next n
            Catch ex As Exception
                _LastExcpt = ex
                Return False
            End Try
        End Function

    End Class

End Namespace
