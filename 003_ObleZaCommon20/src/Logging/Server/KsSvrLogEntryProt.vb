' Plain-text entry of type PRT: the trimmed Text is written unchanged as the base payload with
' format UTF, and on re-read the base stores the line's remainder untrimmed as Text.
Namespace Logging.Server
    Public Class KsSvrLogEntryProt
        Inherits KsSvrLogEntryBase
        '
        Public Sub New()
            MyBase.New()
            Format = "UTF"
            EntryType = "PRT"
        End Sub
        Public Sub New(ByVal InfoText As String)
            MyBase.New()
            Format = "UTF"
            EntryType = "PRT"
            Text = InfoText
        End Sub
        '
        Public Property Text() As String
            Get
                Return _Content
            End Get
            Set(ByVal value As String)
                _Content = (String.Empty & value).Trim
            End Set
        End Property
    End Class
End Namespace
