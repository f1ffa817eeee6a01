Partial Public Class KsTcpStdHelper

    ''' <summary>
    ''' Der Name der Datei, in denguleltige MimeTypes definiert sind.
    ''' </summary>
    Private Const COMPONENT_MIMETYPES As String = "MimeTypes.TXT"



End Class
