' Worker contract for a transport container pipeline: a main handler plus error, timeout, misc and
' unknown handlers, all with the same six parameters, and a counter update method. Each handler
' returns a KsTrnspContainerActions code. CallHandler through CallUnknownHandler match these five
' handlers one to one, so a returned code can name the next handler to run, while RequeueContainer
' and RemoveContainer say what happens to the container itself.
Imports System
Imports ObleZa.Common20.Data
Namespace Transport
Public Interface IKsTrnspContainerWorker
    ''' <summary>
    ''' Container is passed ByRef, so a handler may put a different container object in the caller's
    ''' variable. Every handler receives the same five directories, one for the base and one for
    ''' each outcome category.
    ''' </summary>
    Function HandleContainer(ByRef Container As KsDataTrnspContainer _
            , ByVal BaseDir As System.IO.DirectoryInfo _
            , ByVal ErrDir As System.IO.DirectoryInfo _
            , ByVal TimeOutDir As System.IO.DirectoryInfo _
            , ByVal MiscDir As System.IO.DirectoryInfo _
            , ByVal UnknownDir As System.IO.DirectoryInfo _
            ) As KsTrnspContainerActions
    Function HandleContainerError(ByRef Container As KsDataTrnspContainer _
            , ByVal BaseDir As System.IO.DirectoryInfo _
            , ByVal ErrDir As System.IO.DirectoryInfo _
            , ByVal TimeOutDir As System.IO.DirectoryInfo _
            , ByVal MiscDir As System.IO.DirectoryInfo _
            , ByVal UnknownDir As System.IO.DirectoryInfo _
            ) As KsTrnspContainerActions
    Function HandleContainerTimeout(ByRef Container As KsDataTrnspContainer _
            , ByVal BaseDir As System.IO.DirectoryInfo _
            , ByVal ErrDir As System.IO.DirectoryInfo _
            , ByVal TimeOutDir As System.IO.DirectoryInfo _
            , ByVal MiscDir As System.IO.DirectoryInfo _
            , ByVal UnknownDir As System.IO.DirectoryInfo _
            ) As KsTrnspContainerActions
    Function HandleContainerMisc(ByRef Container As KsDataTrnspContainer _
            , ByVal BaseDir As System.IO.DirectoryInfo _
            , ByVal ErrDir As System.IO.DirectoryInfo _
            , ByVal TimeOutDir As System.IO.DirectoryInfo _
            , ByVal MiscDir As System.IO.DirectoryInfo _
            , ByVal UnknownDir As System.IO.DirectoryInfo _
            ) As KsTrnspContainerActions
    Function HandleContainerUnknown(ByRef Container As KsDataTrnspContainer _
            , ByVal BaseDir As System.IO.DirectoryInfo _
            , ByVal ErrDir As System.IO.DirectoryInfo _
            , ByVal TimeOutDir As System.IO.DirectoryInfo _
            , ByVal MiscDir As System.IO.DirectoryInfo _
            , ByVal UnknownDir As System.IO.DirectoryInfo _
            ) As KsTrnspContainerActions
    ''' <summary>
    ''' Only the OK outcome carries a byte count and a date; the other outcomes are plain increment
    ''' flags, and ResetValues travels in the same call.
    ''' </summary>
    Sub SetForwardActionValues(ByVal IncrCntrOK As Boolean _
            , ByVal OkBytes As Long _
            , ByVal LastOkDate As Date _
            , ByVal IncrCntrRetry As Boolean _
            , ByVal IncrCntrError As Boolean _
            , ByVal IncrCntrTmeTO As Boolean _
            , ByVal IncrCntrMisc As Boolean _
            , ByVal IncrCntrUnkwn As Boolean _
            , ByVal ResetValues As Boolean)

End Interface
End Namespace
