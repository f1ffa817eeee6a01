Imports ObleZa.Net.Tcp.Ip
Imports ObleZa.Net.Data.Http
Imports ObleZa.Net.Trns.Sockets


Namespace Data.Http
  ''' -----------------------------------------------------------------------------
  ''' Class	 : KsHttpClientTransmManager01
  ''' 
  ''' -----------------------------------------------------------------------------
  ''' <summary>
  ''' This class implements a data object for a HTTP Client Transmission Manager.
  ''' </summary>
  ''' <remarks>
  ''' </remarks>
  ''' -----------------------------------------------------------------------------
  Public Class KsHttpClientTransmManager01
    Implements IKsTcpTrnsmReceiver
    Implements IKsTcpTrnsmSender

#Region " private members "
    ''' <summary>
    ''' _Rec collects the received response; _Snd is the request being sent.
    ''' </summary>
    Private _Rec As KsHttpResponse
    Private _Snd As KsHttpRequest
    ''' <summary>
    ''' Absolute read position in the request's raw stream, advanced by each GetNextData call.
    ''' </summary>
    Private _SndOffset As Int64 = 0
    Private _CloseConn As Boolean = False
    Private _NoConn As Boolean = False

    '--- "Recveiver Statistic Data"  -------------------------------------------------------------
    Private _RecLastBytes As Int32      ' Anzahl Byte des letzten Lesezugriffes
    Private _RecLastSpan As Int32       ' Dauer des letzten Lesezugriffes in ms
    Private _RecTotalBytes As Int64     ' Gesamtanzahl Byte für alle Lesezugriffe
    Private _RecLastRate As Decimal     ' Nettotransferrate des letzten Lesezugriff
    Private _RecTotalRate As Decimal    ' Durchschnittl. Nettotransferrate über alle Lesezugriff
    Private _RecBuffrLevl As Decimal    ' Belastung des Eingangspuffers in %, bezogen auf die Gesamt-Puffer-Größe
    Private _RecLastTime As Date        ' Zeitpunkt, zu dem das letzte Byte gelesen wurde. 
    '--- "Recveiver Statistic Data"  -------------------------------------------------------------

#End Region ' private members  

#Region " IHttpClientTransmManager Implementierung "

    Public Property RecObj() As KsHttpResponse
      Get
        Return _Rec
      End Get
      Set(ByVal value As KsHttpResponse)
        _Rec = value
      End Set
    End Property

    Public Property SndObj() As KsHttpRequest
      Get
        Return _Snd
      End Get
      Set(ByVal value As KsHttpRequest)
        _Snd = value
      End Set
    End Property

    Public WriteOnly Property SetCloseConn() As Boolean
      Set(ByVal value As Boolean)
        _CloseConn = value
      End Set
    End Property

    Public ReadOnly Property ConnLost() As Boolean
      Get
        Return _NoConn
      End Get
    End Property

#End Region ' IHttpClientTransmManager Implementierung

#Region " IKsTcpTrnsmReceiver Implementierung "

    ' Die Eigenschaften wurden im Bezug zum Sender benamt. Hier liegen Sie aus Sicht des Receivers vor

    Public ReadOnly Property CloseConnection() As Boolean Implements IKsTcpTrnsmReceiver.CloseConnection
      Get
        ' Before the response is complete, only SetCloseConn closes the connection. Afterwards, a
        ' response without keep-alive also closes it.
        If _Rec.DataComplete Then
          Return _CloseConn Or Not (_Rec.KeepAlive)
        Else
          Return _CloseConn
        End If
      End Get
    End Property

    ' Diese Property hat aus Sicht der Verbindung zwei Bedeutungen. Hier liegt sie aus den SND-Blickwinkel vor.
    ' Aus Sicht des RCV-Objektes ist die Logik umgekehrt.

    Public WriteOnly Property ConnectionClosed() As Boolean Implements IKsTcpTrnsmReceiver.ConnectionClosed, IKsTcpTrnsmSender.ConnectionClosed
      Set(ByVal value As Boolean)
        ' Written by the connection side; read back through ConnLost.
        _NoConn = value
      End Set
    End Property

    ' Da die Verbindung aus Sicht des Senders und Receivers sich lediglich in diesen beiden Eigenschaften unterscheidet,
    ' ist die Logik umgekehrt.

    ' --> HasData entspricht genau dem Gegenteil der Eigenschaft DataCompl des DataObj:

    Public ReadOnly Property HasData() As Boolean
      Get
        Return False
      End Get
    End Property

    Public ReadOnly Property ReadyToRead() As Boolean Implements IKsTcpTrnsmReceiver.ReadyToRead
      Get
        Return True
      End Get
    End Property

    ' --> GetNextData lesen wir ein bischen unrittig aus den DataObj aus

    Public ReadOnly Property RecCompl() As Boolean Implements IKsTcpTrnsmReceiver.RecCompl
      Get
        Return _Rec.DataComplete
      End Get
    End Property

    ' Wie bekommen wir jetzt die Daten (Request) zum Sender oder zurück in das DataObj (Response) des Receivers

    ' Für Base64 codierte Data
    Public Function SetNextData(ByVal Result As String) As Boolean Implements IKsTcpTrnsmReceiver.SetNextData
      Try
        Result = String.Empty
        Return False
      Catch ex As Exception
        Return False
      End Try
    End Function

    ' Für Dta-Arrays
    Public Function SetNextData(ByVal Data() As Byte, ByVal Count As Integer) As Boolean Implements IKsTcpTrnsmReceiver.SetNextData
      ' Received bytes go straight into the response object; bytes beyond the end of the response
      ' are not reported back.
      Return _Rec.AddData(Data, Count)
    End Function

#End Region ' IKsTcpTrnsmReceiver Implementierung

#Region " IKsTcpTrnsmMonitor Angestuerungen "

    ' statistic -- keine Notwendigen Anpassungen wegen IntervallPartner

    ' Data of the last finished receiving action
    Public Property LastRecBytes() As System.Int32 Implements IKsTcpTrnsmReceiver.LastRecBytes
      Get
        Return _RecLastBytes
      End Get
      Set(ByVal value As System.Int32)
        ' Negative values are stored as 0, as in the other receive statistics.
        If value < 0 Then value = 0
        _RecLastBytes = value
      End Set
    End Property

    Public Property LastReceivingSpan() As System.Int32 Implements IKsTcpTrnsmReceiver.LastReceivingSpan
      Get
        Return _RecLastSpan
      End Get
      Set(ByVal value As System.Int32)
        If value < 0 Then value = 0
        _RecLastSpan = value
      End Set
    End Property

    Public Property LastRecRate() As System.Decimal Implements IKsTcpTrnsmReceiver.LastRecRate
      Get
        Return _RecLastRate
      End Get
      Set(ByVal value As System.Decimal)
        If value < 0 Then value = 0
        _RecLastRate = value
      End Set
    End Property

    ' Data of all finished receiving action

    Public Property TotalRecBytes() As System.Int64 Implements IKsTcpTrnsmReceiver.TotalRecBytes
      Get
        Return _RecTotalBytes
      End Get
      Set(ByVal value As System.Int64)
        If value < 0 Then value = 0
        _RecTotalBytes = value
      End Set
    End Property

    Public Property TotalRecRate() As System.Decimal Implements IKsTcpTrnsmReceiver.TotalRecRate
      Get
        Return _RecTotalRate
      End Get
      Set(ByVal value As System.Decimal)
        If value < 0 Then value = 0
        _RecTotalRate = value
      End Set
    End Property

    ' Puffergröße, zwischengespeicherte Ist-Größen sind Porpertys des jeweiligen Connection Handlers

    Public Property RecBufferLevel() As System.Decimal Implements IKsTcpTrnsmReceiver.RecBufferLevel
      Get
        Return _RecBuffrLevl
      End Get
      Set(ByVal value As System.Decimal)
        ' Kept within 0 to 100 percent.
        If value < 0 Then value = 0 Else If value > 100 Then value = 100
        _RecBuffrLevl = value
      End Set
    End Property

    ' last data activity

    Public Property RecLastTimeUTC() As Date Implements IKsTcpTrnsmReceiver.RecLastTimeUTC
      Get
        Return _RecLastTime
      End Get
      Set(ByVal value As Date)
        _RecLastTime = value
      End Set
    End Property

#End Region ' IKsTcpTrnsmMonitor Angestuerungen 

#Region " IKsTcpTrnsmSender Implementierung "

    ' Die Eigenschaften wurden im Bezug zum Sender benamt

    Private ReadOnly Property CloseConnection1() As Boolean Implements IKsTcpTrnsmSender.CloseConnection
      Get
        ' Same rule as the receiver side, applied to the request.
        If _Snd.DataComplete Then
          Return _CloseConn Or Not (_Snd.KeepAlive)
        Else
          Return _CloseConn
        End If
      End Get
    End Property

    Public ReadOnly Property DataCompl() As Boolean Implements IKsTcpTrnsmSender.DataCompl
      Get
        Return _Snd.DataComplete
      End Get
    End Property

    ' Für Base64 codierte Data

    Public Function GetNextData(ByRef Result As String) As Boolean Implements IKsTcpTrnsmSender.GetNextData
      Result = String.Empty
      Return False
    End Function

    ' Für byte-array basierte Data

    Public Function GetNextData(ByRef Data() As System.Byte, ByVal Count As System.Int32, ByRef Read As System.Int32) As Boolean Implements IKsTcpTrnsmSender.GetNextData
      ' The whole buffer length is requested, not Count. The offset advances only by the bytes
      ' actually read.
      If _Snd.GetData(Data, _SndOffset, Data.Length, Read) = True Then
        _SndOffset += Read
        Return True
      Else
        Return False
      End If
    End Function

    Private ReadOnly Property HasData1() As Boolean Implements IKsTcpTrnsmSender.HasData
      Get
        ' True while the request has not yet reported its end.
        Return Not (_Snd.DataComplete)
      End Get
    End Property

    Public ReadOnly Property SendCompl() As Boolean Implements IKsTcpTrnsmSender.SendCompl
      Get
      End Get
    End Property

    Public ReadOnly Property WaitForCompelte() As Boolean Implements IKsTcpTrnsmSender.WaitForCompelte, IKsTcpTrnsmReceiver.WaitForCompelte
      Get
        ' Always True.
        Return True
      End Get
    End Property

#End Region ' IKsTcpTrnsmSender Implementierung

#Region " IKsTcpTrnsmMonitor Angestuerungen (Send) "

    Public WriteOnly Property LastSendUTC() As Date Implements IKsTcpTrnsmSender.LastSendUTC
      Set(ByVal value As Date)
        ' Data for sender transmission results after last sending action
      End Set
    End Property

#End Region ' IKsTcpTrnsmMonitor Angestuerungen (Send)

#Region " IKsTcpTrnsmMonitor Angestuerungen (Send - NOT IMPL in rel 0 0 9) "

    Public Property TotalBytesSend() As Long Implements IKsTcpTrnsmSender.TotalBytesSend
      Get
      End Get
      Set(ByVal value As Long)
      End Set
    End Property

#End Region ' IKsTcpTrnsmMonitor Angestuerungen (Send - NOT IMPL in rel 0 0 9)

  End Class

End Namespace
