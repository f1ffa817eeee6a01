Option Strict On

Imports ObleZa.Net.Clients

Namespace Clients.HTTP

   ''' <summary>
   ''' Argument für das Http-Client-StateChanged-Ereignis
   ''' </summary>
   ''' <remarks>
   ''' Ver: 2011-05-07
   ''' </remarks>
   Public Class KsHttpClientStateChangedEventArgs

      Private _State As KsHttpConnStates
      Private _Abort As Boolean

      '--------------------------------------------------------------------------------

      ''' <summary>
      ''' Initialisiert die Instanz
      ''' </summary>
      ''' <param name="xState">der Aktuelle Zustand</param>
      Public Sub New(ByVal xState As KsHttpConnStates)
         MyBase.New()
         _State = xState
      End Sub

      '--------------------------------------------------------------------------------

      ''' <summary>
      ''' Der aktuelle Zustand
      ''' </summary>
      Public ReadOnly Property State() As KsHttpConnStates
         Get
            Return _State
         End Get
      End Property

      '--------------------------------------------------------------------------------

      ''' <summary>
      ''' Der Client soll abgebrochen werden
      ''' </summary>
      ''' <remarks>
      ''' Ver: 2011-09-20
      ''' </remarks>
      Public Property Abort() As Boolean
         Get
            Return _Abort
         End Get
         Set(ByVal xVal As Boolean)
            ' The flag is only stored here, so the abort happens only if the code raising the
            ' event reads it back afterwards.
            _Abort = xVal
         End Set
      End Property

      '--------------------------------------------------------------------------------

      ''' <summary>
      ''' Steht für "IsConnected"
      ''' </summary>
      ''' <remarks>
      ''' Ver: 2011-01-21
      ''' </remarks>
      Public ReadOnly Property IsConnected() As Boolean
         Get
            ' Only bits 2 to 7 of the state value count. Values 0 to 3 and any value whose set
            ' bits all lie above bit 7 read as not connected: 3 And 252 = 0 gives False, 4 And 252
            ' = 4 gives True, 256 And 252 = 0 gives False.
            Return ((CInt(_State) And 252) > 0)
         End Get
      End Property

      '--------------------------------------------------------------------------------

   End Class

End Namespace
