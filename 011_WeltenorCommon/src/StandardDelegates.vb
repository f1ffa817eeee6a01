''' <summary>
''' Handler for file-copy progress; the arguments go ByRef, so a handler may replace them.
''' </summary>
Public Delegate Sub QuavitoFileCopyProgressEventHandler(ByVal Sender As Object, _
                                                    ByRef e As QuavitoFileCopyProgressEventArgs)
