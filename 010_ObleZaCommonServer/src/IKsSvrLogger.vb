''' <summary>
''' Declares the lifecycle and settings shared by the server loggers. Start, Stop with a time limit
''' and Kill control it. Four log files are named for traffic, data, trace and user entries. It also
''' holds a write interval, the file and entry date formats, a file change interval for each log,
''' and a maximum entry length for each log.
''' </summary>
Public Interface IKsSvrLogger

    Function Start() As Boolean
    Function Kill() As Boolean
    Function [Stop](ByVal StopTime As Integer) As Boolean

    Property TraficLogFile() As String
    Property DataLogFile() As String
    Property TraceLogFile() As String
    Property UserLogFile() As String
    Property ServerIP() As String

    Property WriteInterval() As Integer
    Property FileDateFormat() As String
    Property EntryDateFormat() As String
    Property FileExtension() As String

    Property NewDataLogInterval() As KshsLoggerFileChangeInterv
    Property NewTraceLogInterval() As KshsLoggerFileChangeInterv
    Property NewTraficLogInterval() As KshsLoggerFileChangeInterv
    Property NewUserLogInterval() As KshsLoggerFileChangeInterv

    Property MaxTraceEntryLength() As Integer
    Property MaxTraficEntryLength() As Integer
    Property MaxDataEntryLength() As Integer
    Property MaxUserEntryLength() As Integer

End Interface
