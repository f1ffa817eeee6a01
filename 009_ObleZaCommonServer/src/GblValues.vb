''' <summary>
''' All five identifiers share the same version suffix.
''' </summary>
Partial Friend Class GblValues
    Friend Shared ReadOnly ClientVersHTTP As String = "OBLEZA HTTP-Client, Vers.: " & System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    Friend Shared ReadOnly ClientVersDEX As String = "OBLEZA DEX-Client, Vers.: " & System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    Friend Shared ReadOnly ClientSequezHTTP As String = "OBLEZA HTTP-SimpleContent Sequencer, Vers.: " & System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    Friend Shared ReadOnly ClientSngSndrHTTP As String = "OBLEZA HTTP-SingleMsg-Client, Vers.: " & System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
    ''' <summary>
    ''' This label alone adds "(synch)" between the client name and ", Vers.: ".
    ''' </summary>
    Friend Shared ReadOnly ClientDEXoverHTTP As String = "OBLEZA DEX-ZWO Client (synch), Vers.: " & System.Reflection.Assembly.GetAssembly(New GblValues().GetType).GetName.Version.ToString(4)
End Class
