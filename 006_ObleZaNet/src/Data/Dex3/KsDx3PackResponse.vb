Imports System.IO
Imports ObleZa.Common20.BinData

Namespace Data.Dex3

Public Class KsDx3PackResponse
  Inherits KsDx3PackageBase

#Region "Konstruktor"

  Public Sub New(ByVal IsServer As Boolean)
    If IsServer = True Then _PackageType = KsDx3PackageTypes.ResponseSvr _
    Else _PackageType = KsDx3PackageTypes.ResponseClt
  End Sub

  Public Sub New(ByVal SourcePackage As KsDx3PackageBase)
    MyBase.SetDataFromBaseClass(SourcePackage)
    If Not (_PackageType = KsDx3PackageTypes.ResponseClt Or _PackageType = KsDx3PackageTypes.ResponseSvr) Then _
    Throw New KsDx3FormatException(560, "FORMAT-FEHLER:" & vbCrLf & _
      "Der Pakettyp des Basispakets paßt nicht zur Paketinstanz!" & vbCrLf & _
      "    Paketinstanz .......: " & Me.GetType.Name & vbCrLf & _
      "    Pakettyp (Basis) ...: " & _PackageType.ToString)
  End Sub

  Public Sub New(ByVal IsServer As Boolean, ByVal KeyBase64 As String)
    MyBase.New(KeyBase64)
    If IsServer = True Then _PackageType = KsDx3PackageTypes.ResponseSvr _
    Else _PackageType = KsDx3PackageTypes.ResponseClt
  End Sub

  Public Sub New(ByVal IsServer As Boolean, ByVal KeyBase64 As String, _
    ByVal CryptDlgt As KsDx3CryptDelegate, ByVal HashDlgt As KsDx3HashDelegate)
    MyBase.New(KeyBase64, CryptDlgt, HashDlgt)
    If IsServer = True Then _PackageType = KsDx3PackageTypes.ResponseSvr _
    Else _PackageType = KsDx3PackageTypes.ResponseClt
  End Sub

#End Region
#Region "Eigenschaften"

  Public ReadOnly Property PackageType() As KsDx3PackageTypes
    Get
      Return _PackageType
    End Get
  End Property

#End Region
#Region "Methoden : Daten schreiben"

  ''' <summary>
  ''' Daten anhängen oder (nach Leerung des Pakets) neuen Inhalt setzen.
  ''' </summary>
  ''' <param name="Data">Daten als ASCII(7bit).</param>
  ''' <param name="Override">TRUE: Vorhandenen Inhalt überschreiben mit neuem Inhalt.</param>
  Public Function AppendASC(ByVal Data As String, _
    ByVal Override As Boolean) As Boolean
    Try
      _LastExcpt = Nothing
      AppendASC = True
      If HandleOverride(Override) Then
        If Not String.IsNullOrEmpty(Data) Then
          Dim ASCIIconverter As New Text.ASCIIEncoding
          Dim Bff() As Byte = ASCIIconverter.GetBytes(Data)
          If Not Override Then _Data.Position = _Data.Length
          AppendASC = WritePayload(Bff, 0, Bff.Length)
        End If
      Else
        AppendASC = False
      End If
    Catch ex As Exception
      _LastExcpt = ex
      AppendASC = False
    End Try
  End Function

  ''' <summary>
  ''' Daten anhängen oder (nach Leerung des Pakets) neuen Inhalt setzen.
  ''' </summary>
  ''' <param name="Data">Daten als ISO-8859-1(8bit/ANSI).</param>
  ''' <param name="Override">TRUE: Vorhandenen Inhalt überschreiben mit neuem Inhalt.</param>
  Public Function AppendISO8859_1(ByVal Data As String, _
    ByVal Override As Boolean) As Boolean
    Try
      _LastExcpt = Nothing
      AppendISO8859_1 = True
      If HandleOverride(Override) Then
        If Not String.IsNullOrEmpty(Data) Then
          Dim Bff() As Byte = Text.Encoding.GetEncoding(1252).GetBytes(Data)
          If Not Override Then _Data.Position = _Data.Length
          AppendISO8859_1 = WritePayload(Bff, 0, Bff.Length)
        End If
      Else
        AppendISO8859_1 = False
      End If
    Catch ex As Exception
      _LastExcpt = ex
      AppendISO8859_1 = False
    End Try
  End Function

  ''' <summary>
  ''' Daten anhängen oder (nach Leerung des Pakets) neuen Inhalt setzen.
  ''' </summary>
  ''' <param name="Data">Daten als UTF8.</param>
  ''' <param name="Override">TRUE: Vorhandenen Inhalt überschreiben mit neuem Inhalt.</param>
  Public Function AppendUTF8(ByVal Data As String, _
    ByVal Override As Boolean) As Boolean
    Try
      _LastExcpt = Nothing
      AppendUTF8 = True
      If HandleOverride(Override) Then
        If Not String.IsNullOrEmpty(Data) Then
          Dim UTF8converter As New Text.UTF8Encoding
          Dim Bff() As Byte = UTF8converter.GetBytes(Data)
          If Not Override Then _Data.Position = _Data.Length
          AppendUTF8 = WritePayload(Bff, 0, Bff.Length)
        End If
      Else
        AppendUTF8 = False
      End If
    Catch ex As Exception
      _LastExcpt = ex
      AppendUTF8 = False
    End Try
  End Function

  ''' <summary>
  '''Daten anhängen oder (nach Leerung des Pakets) neuen Inhalt setzen.
  ''' </summary>
  ''' <param name="Bff">Daten als Byte-Array.</param>
  ''' <param name="Override">TRUE: Vorhandenen Inhalt überschreiben mit neuem Inhalt.</param>
  Public Function AppendBIN(ByVal Bff() As Byte, _
    ByVal Override As Boolean) As Boolean
    Return AppendBIN(Bff, 0, Bff.Length, Override)
  End Function

  ''' <summary>
  ''' Daten anhängen oder (nach Leerung des Pakets) neuen Inhalt setzen.
  ''' </summary>
  ''' <param name="Bff">Daten im Byte-Array.</param>
  ''' <param name="Offset">Startposition im Array.</param>
  ''' <param name="Count">Zu lesende Byte-Anzahl.</param>
  ''' <param name="Override">TRUE: Vorhandenen Inhalt überschreiben mit neuem Inhalt.</param>
  ''' <returns>TRUE: ERfolg. False: Fehler -> LastException abfragen!</returns>
  Public Function AppendBIN(ByVal Bff() As Byte, ByVal Offset As Integer, _
    ByVal Count As Integer, ByVal Override As Boolean) As Boolean
    Try
      _LastExcpt = Nothing
      If HandleOverride(Override) Then
        If Not Override Then _Data.Position = _Data.Length
        Return WritePayload(Bff, Offset, Count)
      Else
        Return False
      End If
    Catch ex As Exception
      _LastExcpt = ex
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Objekt serialisiert anhängen oder (nach Leerung des Pakets) neuen Inhalt setzen.
  ''' </summary>
  ''' <param name="Obj">Daten als Objekt.</param>
  ''' <param name="Override">TRUE: Vorhandenen Inhalt überschreiben mit neuem Inhalt.</param>
  ''' <remarks>
  ''' Ein Objekt muß, wenn es gelesen werden soll, in eine Variable vom gleichen Typ
  ''' eingelesen und explizit gecastet werden!
  ''' Beispiel:
  ''' Paket = kssvr.Read20Rqst(tmt)
  ''' Dim t As (gleicher Objekttyp wie Obj mit OBJ gefüllt wurde)
  ''' t = CType(Paket.ReadNextObject(), Millipde2)
  ''' ReadNextObject reads back only simple values (primitives, String, Date, Decimal, TimeSpan) and their arrays; any other object is refused.
  ''' </remarks>
  Public Function AppendObject(ByVal Obj As Object, _
    ByVal Override As Boolean) As Boolean
    Try
      _LastExcpt = Nothing
      AppendObject = True
      If Obj Is Nothing Then Return False
      If HandleOverride(Override) Then
        If Not Override Then _Data.Position = _Data.Length
        Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
        bf.Serialize(_Data, Obj)
      Else
        Return False
      End If
    Catch ex As Exception
      _LastExcpt = ex
      AppendObject = False
    End Try
  End Function

  ''' <summary>
  ''' Binär serialisierbares Objekt anhängen oder (nach Leerung des Pakets) neuen Inhalt setzen.
  ''' </summary>
  ''' <param name="Obj">Objekt mit binärer Serialisierung.</param>
  ''' <param name="Override">TRUE: Vorhandenen Inhalt überschreiben mit neuem Inhalt.</param>
  Public Function AppendKsBinObj(ByVal Obj As IKsBinSerial, _
    ByVal Override As Boolean) As Boolean
    Dim Strm As Stream
    Try
      _LastExcpt = Nothing
      AppendKsBinObj = True
      If Obj Is Nothing Then Return False
      If HandleOverride(Override) Then
        If Not Override Then _Data.Position = _Data.Length
        Strm = _Data
        Return Obj.GetBytes(Strm)
      Else
        Return False
      End If
    Catch ex As Exception
      _LastExcpt = ex
      AppendKsBinObj = False
    End Try
  End Function

#End Region
#Region "Methoden : Daten auslesen"

  ''' <summary>
  ''' Paketdaten als ASCII zurückgeben. Für die Daten das Echo des Server-Paketes
  ''' anfordern!
  ''' </summary>
  ''' <remarks>ASCII:USASCII</remarks>
  Public Function ReadAsASC() As String
    Try
      _LastExcpt = Nothing
      If _Data Is Nothing Then Return String.Empty
      Dim ASCIIconverter As New Text.ASCIIEncoding
      Return ASCIIconverter.GetString(_Data.ToArray)
    Catch ex As Exception
      _LastExcpt = ex
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Paketdaten als ISO-8859-1 zurückgeben. Für die Daten das Echo des 
  ''' Server-Paketes anfordern!
  ''' </summary>
  ''' <remarks>Einzelzeichen als ANSI -> Kompatibilität hält bis 255 Zeichen!</remarks>
  Public Function ReadAsISO8859_1() As String
    Try
      _LastExcpt = Nothing
      If _Data Is Nothing Then Return String.Empty
      Return Text.Encoding.GetEncoding(1252).GetString(_Data.ToArray)
    Catch ex As Exception
      _LastExcpt = ex
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Paketdaten als UTF8 zurückgeben. Für die Daten das Echo des Server-Paketes
  ''' anfordern!
  ''' </summary>
  Public Function ReadAsUTF8() As String
    Try
      _LastExcpt = Nothing
      If _Data Is Nothing Then Return String.Empty
      Dim converter As New Text.UTF8Encoding
      Return converter.GetString(_Data.ToArray)
    Catch ex As Exception
      _LastExcpt = ex
      Return String.Empty
    End Try
  End Function

  ''' <summary>
  ''' Paketdaten als Byte-Array zurückgeben. Für die Daten das Echo des Server-Paketes
  ''' anfordern!
  ''' </summary>
  Public Function ReadBIN() As Byte()
    Try
      If _Data Is Nothing Then Return New Byte(-1) {}
      Return _Data.ToArray
    Catch ex As Exception
      _LastExcpt = ex
      Return New Byte(-1) {}
    End Try
  End Function

  ''' <summary>
  ''' Nächstes binär serialisiertes Objekt aus den Paketdaten lesen.
  ''' </summary>
  ''' <param name="Obj">Zielobjekt, das sich aus dem Datenstrom füllt.</param>
  Public Function ReadNextKsBinObj(ByRef Obj As IKsBinSerial) As Boolean
    Try
      ReadNextKsBinObj = True
      If _Data Is Nothing Or Obj Is Nothing Then Return False
      Dim Strm As Stream = _Data
      ReadNextKsBinObj = Obj.FromBytes(Strm)
    Catch ex As Exception
      _LastExcpt = ex
      ReadNextKsBinObj = False
    End Try
  End Function

  ''' <summary>
  ''' Objekt deserialisieren.
  ''' </summary>
  ''' <remarks>
  ''' Ein Objekt muß, wenn es gelesen werden soll, in eine Variable vom gleichen Typ
  ''' eingelesen und explizit gecastet werden!
  ''' Beispiel:
  ''' Paket = kssvr.Read20Rqst(tmt)
  ''' Dim t As (gleicher Objekttyp wie Obj mit OBJ gefüllt wurde)
  ''' t = CType(Paket.ReadNextObject(), Millipde2)
  ''' ReadNextObject reads back only simple values (primitives, String, Date, Decimal, TimeSpan) and their arrays; any other object is refused.
  ''' </remarks>
  Public Function ReadNextObject() As Object
    Try
      ReadNextObject = Nothing
      If _Data Is Nothing Then Return Nothing
      Dim bf As New System.Runtime.Serialization.Formatters.Binary.BinaryFormatter
      bf.Binder = New KsDx3PackRequest.PayloadObjBinder
      ReadNextObject = bf.Deserialize(_Data)
    Catch ex As Exception
      _LastExcpt = ex
      ReadNextObject = Nothing
    End Try
  End Function

#End Region
#Region "Private Members"

  ''' <summary>
  '''Datenspeicher initialisieren bzw. neu erzeugen.
  ''' </summary>
  ''' <param name="Override">TRUE: Neuerzeugung.</param>
  ''' <returns>TRUE: Datenspeicher erzeugt. False: Fehler -> LastException abfragen!</returns>
  Private Function HandleOverride(ByVal Override As Boolean) As Boolean
    Try
      _LastExcpt = Nothing
      HandleOverride = True
      If Override Then
        If Not (_Data Is Nothing) Then
          _Data.Close()
          _Data.Dispose()
          _Data = Nothing
        End If
      End If
      If _Data Is Nothing Then _Data = New MemoryStream
    Catch ex As Exception
      _LastExcpt = ex
      HandleOverride = False
    End Try
  End Function

#End Region

End Class
End Namespace
