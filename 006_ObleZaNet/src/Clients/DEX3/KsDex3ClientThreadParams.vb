Imports ObleZa.Net.Data.Dex3


Namespace Clients.DEX3
  ''' <summary>
  ''' Strukturdefinition für die Übergabe und Überprüfung aller LogonAbhängigen
  ''' Daten und die Statuserfassung des Client-Session-Threads.
  ''' </summary>
  Public Structure KsDex3ClientThreadParams
    ''' <summary>
    ''' Objekt zur Behandlung von DEX3-Datenpaketen, Logon und Logoff.
    ''' </summary>
    ''' <remarks></remarks>
    Dim PrcHandler As KsDx3ProcessHandler
    ''' <summary>
    ''' Kennzeichen: Senden ist bereit.
    ''' </summary>
    ''' <remarks></remarks>
    Dim IsSendReady As Boolean
    ''' <summary>
    ''' Kennzeichen: Empfangen ist bereit.
    ''' </summary>
    ''' <remarks></remarks>
    Dim IsRecvReady As Boolean
    ''' <summary>
    ''' Kennzeichen: Die Session wurde abgebrochen.
    ''' </summary>
    ''' <remarks></remarks>
    Dim IsAborted As Boolean
    ''' <summary>
    ''' Kennzeichen: Es ist ein Fehler aufgetreten.
    ''' </summary>
    ''' <remarks></remarks>
    Dim HasError As Boolean
    ''' <summary>
    ''' Zusammenfassung der Fehlerfreundkbeit und gegenseitigen Aktivierung von Send und
    ''' Receive.
    ''' </summary>
    ''' <remarks></remarks>
    ReadOnly Property IsReady() As Boolean
      Get
        ' Ready only when both directions are ready and the session is neither aborted nor in
        ' error.
        Return (IsSendReady And IsRecvReady) And Not (IsAborted Or HasError)
      End Get
    End Property
    ''' <summary>
    ''' Zurücksetzen aller Kennzeichen und Löschen aller Objektreferenzen
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()
      ' Being a structure, Clear resets only this copy; copies made earlier keep their values.
      PrcHandler = Nothing
      IsSendReady = False
      IsRecvReady = False
      IsAborted = False
      HasError = False
    End Sub
  End Structure

End Namespace
