' Holds only fixed string constants for the DEX2 transmission, grouped into three classes:
' relative HTTP paths with a content-type string, the names used as transmission data types, and
' the labels and markers for transmission headers. None of the classes has state or methods, so
' each value is a compile-time constant shared by every caller that uses it.
Namespace DEX2
''' <summary>
''' Every path here begins with /DEX2/. The exact text, including its case, is what a caller
''' receives.
''' </summary>
Public Class KsDx2HttpURLs
    Public Const OPEN As String = "/DEX2/ConnOpen"
    Public Const CLOSE As String = "/DEX2/ConnClose"
    Public Const ISALIVE As String = "/DEX2/IsAlive"
    Public Const POLL As String = "/DEX2/POLL"
    Public Const TASKABORT As String = "/DEX2/TaskAbort"
    Public Const TASKSTATE As String = "/DEX2/TastStates"
    Public Const REQUEST As String = "/DEX2/Request"
    Public Const USRCHECK As String = "/DEX2/ChkUsr"
    Public Const DEX2DATATYPE As String = "xApplication/DEX2"
End Class
''' <summary>
''' Type names for a transmission. The connection, error, open-info and user-check names carry no
''' Dx2 prefix, unlike the others.
''' </summary>
Public Class KsDx2TransmDataTypes
    Public Const cDTypeRqst As String = "Dx2Rqst"
    Public Const cDTypeResp As String = "Dx2Resp"

    Public Const cDTypeLive As String = "Dx2Alive"
    Public Const cDTypePoll As String = "Dx2DataPoll"

    Public Const cDTypeTskStates As String = "Dx2TaskStates"
    Public Const cDTypeTskAbort As String = "Dx2TasKAbort"

    Public Const cDTypeTskinfo As String = "Dx2TaskInfo"

    Public Const cDTypeConnOpen As String = "OpenConn"
    Public Const cDTypeConnClose As String = "CloseConn"

    Public Const cDTypeErrInfo As String = "ErrorInfo"

    Public Const cDTypeOpenInfo As String = "OpenInfo"

    Public Const cDTypeUserChck As String = "UserCheck"
End Class
Public Class KsDx2TransmHeaders
    ''' <summary>
    ''' The start marker is delimited by $$ and the end marker by §§. The § character is outside
    ''' ASCII, so the bytes it produces depend on the text encoding in use.
    ''' </summary>
    Public Const cHdrTransmStart As String = "$$Dx2Start$$"
    Public Const cHdrTransmEnd As String = "§§Dx2End§§"

    ''' <summary>
    ''' Every header label in this class, apart from the two markers above, ends with a colon.
    ''' </summary>
    Public Const cHdrDexType As String = "Dx2Type:"
    Public Const cHdrTasKID As String = "TaskID:"
    Public Const cHdrUserID As String = "UserID:"

    Public Const cHdrDataStart As String = "DataStart:"
    Public Const cHdrDataEnd As String = "DataEnd:"
    Public Const cHdrDataTotLen As String = "DataTotalLen:"

    Public Const cHdrMustAnswer As String = "MustAnswer:"

    Public Const cHdrIsCrypted As String = "IsCrypted:"
    Public Const cHdrCryptChk As String = "CryptChk:"

    Public Const cHdrDataTransmCmpl As String = "DataTransmComplete:"

    Public Const cHdrContent As String = "Content:"
    Public Const cHdrCententType As String = "ContentType:"


    Public Const cHdrStatusCde As String = "Status:"
    Public Const cHdrStatusMsg As String = "Statusmessage:"

    Public Const cHdrTskCrnt As String = "TaskCurrent:"
    Public Const cHdrTskMax As String = "TaskMax:"

    Public Const cHdrSoftWare As String = "SndrSoftWare:"
End Class
End Namespace
