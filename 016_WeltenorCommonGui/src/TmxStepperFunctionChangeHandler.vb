''' <summary>
''' Delegate type for handlers that take a sender object and a TmxStepperFunctionEventArgs argument.
''' </summary>
Public Delegate Sub TmxStepperFunctionChangeHandler(ByVal Sender As Object, ByVal E As TmxStepperFunctionEventArgs)
