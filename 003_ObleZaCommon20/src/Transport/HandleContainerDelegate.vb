' Delegate shapes matching IKsTrnspContainerWorker: a container handler that takes the container
' ByRef plus base, error, timeout, misc and unknown directories and returns the next action.
Imports System
Imports ObleZa.Common20.Data
Namespace Transport
Public Delegate Function HandleContainerDelegate(ByRef Container As KsDataTrnspContainer _
            , ByVal BaseDir As System.IO.DirectoryInfo _
            , ByVal ErrDir As System.IO.DirectoryInfo _
            , ByVal TimeOutDir As System.IO.DirectoryInfo _
            , ByVal MiscDir As System.IO.DirectoryInfo _
            , ByVal UnknownDir As System.IO.DirectoryInfo _
            ) As KsTrnspContainerActions

''' <summary>
''' This has the same parameter list as the worker's SetForwardActionValues, so that method can be
''' bound to this delegate.
''' </summary>
Public Delegate Sub SetForwardActionValuesDelegate(ByVal IncrCntrOK As Boolean _
            , ByVal OkBytes As Long _
            , ByVal LastOkDate As Date _
            , ByVal IncrCntrRetry As Boolean _
            , ByVal IncrCntrError As Boolean _
            , ByVal IncrCntrTmeTO As Boolean _
            , ByVal IncrCntrMisc As Boolean _
            , ByVal IncrCntrUnkwn As Boolean _
            , ByVal ResetValues As Boolean)

End Namespace
