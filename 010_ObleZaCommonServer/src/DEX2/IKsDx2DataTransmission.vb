' Declares a transmission object that is filled from received data as a string, bytes or a stream
' and turned back into data to send. The string and byte overloads hand that data back ByRef.
Namespace DEX2

    Public Interface IKsDx2DataTransmission

        ReadOnly Property Dx2Type() As String
        Property MustAnswer() As Boolean
        Property IsComplete() As Boolean

        Function AddRecData(ByVal Data As String) As Boolean
        Function AddRecData(ByVal Data As Byte()) As Boolean
        Function AddRecData(ByVal Data As System.IO.MemoryStream) As Boolean

        Function ToSendData(ByRef SendData As String) As Boolean
        Function ToSendData(ByRef SendData As Byte()) As Boolean
        Function ToSendData(ByVal SendData As System.IO.MemoryStream) As Boolean

    End Interface


End Namespace
