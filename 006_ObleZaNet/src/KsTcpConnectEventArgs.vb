' Carries TCP connection state to event handlers: the connected flag, the server-ready flag, start
' and end times in UTC, an Abort flag a handler may set, and the time the state last changed.
' Constructors and the CloneFromInstance overloads clamp both times by year. A year before 1900
' becomes the 1900 bound, and a year after 2100 becomes the 2100 bound. Because only the year is
' tested, a time late in the year 2100 is kept unchanged.
Option Strict On
Option Explicit On
Option Infer Off


Public Class KsTcpConnectEventArgs
 Inherits EventArgs

#Region "Member"

 ''' <summary>
 ''' Default bounds used when no start or end time is given. The start defaults to the lowest bound
 ''' and the end to the highest.
 ''' </summary>
 Private _ConnStart As DateTime = #1/1/1900#
 Private _ConnEnd As DateTime = #1/1/2100#
 Private _IsConnected As Boolean
 Private _SvrReady As Boolean
 ''' <summary>
 ''' The only settable member. CloneFromInstance neither copies nor resets it.
 ''' </summary>
 Private _Abort As Boolean = False
 ''' <summary>
 ''' Set at construction. CloneFromInstance refreshes it only when a compared value differs from the
 ''' stored one.
 ''' </summary>
 Private _LastDataDate As DateTime = DateTime.UtcNow

#End Region

#Region "construct"

 Public Sub New(ByVal xIsConnected As Boolean)
  _IsConnected = xIsConnected
 End Sub

 Public Sub New(ByVal xIsConnected As Boolean, ByVal xConnStartUTC As DateTime)
  If xConnStartUTC.Year < 1900 Then
   xConnStartUTC = #1/1/1900#
  ElseIf xConnStartUTC.Year > 2100 Then
   xConnStartUTC = #1/1/2100#
  End If
  _ConnStart = xConnStartUTC
  _IsConnected = xIsConnected
 End Sub

 Public Sub New(ByVal xIsConnected As Boolean, ByVal xConnStartUTC As DateTime, ByVal xConnEndUTC As DateTime)
  If xConnStartUTC.Year < 1900 Then
   xConnStartUTC = #1/1/1900#
  ElseIf xConnStartUTC.Year > 2100 Then
   xConnStartUTC = #1/1/2100#
  End If
  _ConnStart = xConnStartUTC
  If xConnEndUTC.Year < 1900 Then
   xConnEndUTC = #1/1/1900#
  ElseIf xConnEndUTC.Year > 2100 Then
   xConnEndUTC = #1/1/2100#
  End If
  _ConnEnd = xConnEndUTC
  _IsConnected = xIsConnected
 End Sub

 ''' <summary>
 ''' Times keep their default bounds. The constructors without this argument leave ServerIsReady
 ''' False.
 ''' </summary>
 Public Sub New(ByVal xIsConnected As Boolean, ByVal xSvrIsReady As Boolean)
  _IsConnected = xIsConnected
  _SvrReady = xSvrIsReady
 End Sub

 Public Sub New(ByVal xIsConnected As Boolean, ByVal xSvrIsReady As Boolean, ByVal xConnStartUTC As DateTime)
  If xConnStartUTC.Year < 1900 Then
   xConnStartUTC = #1/1/1900#
  ElseIf xConnStartUTC.Year > 2100 Then
   xConnStartUTC = #1/1/2100#
  End If
  _ConnStart = xConnStartUTC
  _IsConnected = xIsConnected
  _SvrReady = xSvrIsReady
 End Sub

 Public Sub New(ByVal xIsConnected As Boolean, ByVal xSvrIsReady As Boolean, ByVal xConnStartUTC As DateTime, ByVal xConnEndUTC As DateTime)
  If xConnStartUTC.Year < 1900 Then
   xConnStartUTC = #1/1/1900#
  ElseIf xConnStartUTC.Year > 2100 Then
   xConnStartUTC = #1/1/2100#
  End If
  _ConnStart = xConnStartUTC
  If xConnEndUTC.Year < 1900 Then
   xConnEndUTC = #1/1/1900#
  ElseIf xConnEndUTC.Year > 2100 Then
   xConnEndUTC = #1/1/2100#
  End If
  _ConnEnd = xConnEndUTC
  _IsConnected = xIsConnected
  _SvrReady = xSvrIsReady
 End Sub

#End Region 'construct

#Region "public_function"

 ''' <summary>
 ''' Startzeitpunkt der Verbindung im UTC Format
 ''' </summary>
 Public ReadOnly Property ConnectionStartUTC() As DateTime
  Get
   Return _ConnStart
  End Get
 End Property

 ''' <summary>
 ''' Endzeitpunkt der Verbindung im UTC Format
 ''' </summary>
 Public ReadOnly Property ConnectionEndUTC() As DateTime
  Get
   Return _ConnEnd
  End Get
 End Property

 ''' <summary>
 ''' Verbindungsstatus
 ''' </summary>
 Public ReadOnly Property Isconnected() As Boolean
  Get
   Return _IsConnected
  End Get
 End Property

 ''' <summary>
 ''' zeigt auf ob Server bereit ist (falls Verbindung verbunden)
 ''' </summary>
 Public ReadOnly Property ServerIsReady() As Boolean
  Get
   Return _SvrReady
  End Get
 End Property

 ''' <summary>
 ''' zeigt an ob der Datentransfer abgebrochen werden soll
 ''' </summary>
 Public Property Abort() As Boolean
  Get
   Return _Abort
  End Get
  Set(ByVal value As Boolean)
   _Abort = value
  End Set
 End Property

 ''' <summary>
 ''' Zeit des Datenempfangs
 ''' </summary>
 Public ReadOnly Property DataDate() As DateTime
  Get
   Return _LastDataDate
  End Get
 End Property

 ''' <summary>
 ''' Werte klonen
 ''' </summary>
 ''' <param name="Source">Werte-Quelle</param>
 Public Function CloneFromInstance(ByVal Source As KsTcpConnectEventArgs) As Boolean
  ' The change test compares the incoming values before clamping. A source time in year 1800
  ' therefore counts as a change against a stored 1900 bound, even though the stored value stays
  ' the same.
  Try
   With Source
    If Not .ConnectionEndUTC = _ConnEnd OrElse Not .ConnectionStartUTC = _ConnStart OrElse .Isconnected <> _IsConnected OrElse .ServerIsReady <> _SvrReady Then _LastDataDate = DateTime.UtcNow
    If .ConnectionStartUTC.Year < 1900 Then
     _ConnStart = #1/1/1900#
    ElseIf .ConnectionStartUTC.Year > 2100 Then
     _ConnStart = #1/1/2100#
    Else
     _ConnStart = .ConnectionStartUTC
    End If
    If .ConnectionEndUTC.Year < 1900 Then
     _ConnEnd = #1/1/1900#
    ElseIf .ConnectionEndUTC.Year > 2100 Then
     _ConnEnd = #1/1/2100#
    Else
     _ConnEnd = .ConnectionEndUTC
    End If
    _IsConnected = .Isconnected
    _SvrReady = .ServerIsReady
   End With
   Return True
  Catch ex As Exception
   ' Any exception, including a Source of Nothing failing at the first property read, gives False.
   ' In that case no field has been changed yet.
   Return False
  End Try
 End Function

 Public Function CloneFromInstance(ByVal xIsConnected As Boolean, ByVal xConnStartUTC As DateTime, ByVal xConnEndUTC As DateTime) As Boolean
  Try
   ' This overload ignores the server-ready flag, both in the comparison and in the assignments,
   ' so _SvrReady keeps its previous value.
   If Not xConnEndUTC = _ConnEnd OrElse Not xConnStartUTC = _ConnStart OrElse xIsConnected <> _IsConnected Then _LastDataDate = DateTime.UtcNow
   If xConnStartUTC.Year < 1900 Then
    xConnStartUTC = #1/1/1900#
   ElseIf xConnStartUTC.Year > 2100 Then
    xConnStartUTC = #1/1/2100#
   End If
   _ConnStart = xConnStartUTC
   If xConnEndUTC.Year < 1900 Then
    xConnEndUTC = #1/1/1900#
   ElseIf xConnEndUTC.Year > 2100 Then
    xConnEndUTC = #1/1/2100#
   End If
   _ConnEnd = xConnEndUTC
   _IsConnected = xIsConnected
   Return True
  Catch ex As Exception
   Return False
  End Try
 End Function

 Public Function CloneFromInstance(ByVal xIsConnected As Boolean, ByVal xSrvReady As Boolean, ByVal xConnStartUTC As DateTime, ByVal xConnEndUTC As DateTime) As Boolean
  Try
   ' Works like the overload above but also compares and copies the server-ready flag, so a change
   ' in that flag alone refreshes DataDate.
   If Not xConnEndUTC = _ConnEnd OrElse Not xConnStartUTC = _ConnStart OrElse xIsConnected <> _IsConnected OrElse xSrvReady <> _SvrReady Then _LastDataDate = DateTime.UtcNow
   If xConnStartUTC.Year < 1900 Then
    xConnStartUTC = #1/1/1900#
   ElseIf xConnStartUTC.Year > 2100 Then
    xConnStartUTC = #1/1/2100#
   End If
   _ConnStart = xConnStartUTC
   If xConnEndUTC.Year < 1900 Then
    xConnEndUTC = #1/1/1900#
   ElseIf xConnEndUTC.Year > 2100 Then
    xConnEndUTC = #1/1/2100#
   End If
   _ConnEnd = xConnEndUTC
   _IsConnected = xIsConnected
   _SvrReady = xSrvReady
   Return True
  Catch ex As Exception
   Return False
  End Try
 End Function

#End Region 'public_function

End Class
