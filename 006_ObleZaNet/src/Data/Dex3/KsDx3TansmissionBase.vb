Namespace Data.Dex3
  '''<summary>Die DX-Basisklasse für das V1.0 Protokoll</summary>
  Public Class KsDx3TansmissionBase
    Implements IDisposable

    Private Const cPROTOCOLL As String = "DEX3 V1.0       " '' Typkennzeichen des Protokolls, muss immer genau 16 Zeichen lang sein - wir füllen mit Leerzeichen auf
    '
    Private _SendDate As Date '' Datum zu dem der letzte Verbindungsversuch gestartet wurde

    Private _disposedValue As Boolean = False        ' wird ermittelt ob Ressourcen bereits freigegeben wurden

    Private _IsDisposing As Boolean = False

    ''' <summary>Klasse geschlossen?</summary>
    Public ReadOnly Property IsDisposed() As Boolean
      Get
        Return _disposedValue
      End Get
    End Property

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Not Me._disposedValue Then
        If disposing Then
          ' Andere Objekte, die denen implementieren, freigeben
        End If

        ' noch nicht freigegebene, nicht verwaltete Ressourcen freigeben
      End If
      Me._disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster ordnungsgemäß zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>Die Transmission ist planmäßig geschlossen worden, es sollen keine weiteren Aktionen mehr ausgeführt werden.</summary>
    Public ReadOnly Property IsDisposing As Boolean
      Get
        Return Me._IsDisposing
      End Get
    End Property
    ''' <summary>Bereits geschlossen oder wird geschlossen (Siehe auch IsDisposing)</summary>
    Public ReadOnly Property DoDisposing As Boolean
      Get
        Return Me._IsDisposing Or _disposedValue
      End Get
    End Property

  End Class
End Namespace
