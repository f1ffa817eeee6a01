''' <summary>
''' Grundlegende Klasse für das Senden von Transmissionen durch den Server.
''' </summary>
Public Class KsSvrBasicTransmSender

End Class
