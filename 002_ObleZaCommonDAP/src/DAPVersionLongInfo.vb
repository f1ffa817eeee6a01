''' <summary>
''' Holds a four-part version in public Short fields, which can be reset to zero or joined into
''' dotted text.
''' </summary>
Public Class DAPVersionLongInfo

    Public Major As Short
    Public Minor As Short
    Public Revision As Short
    Public Build As Short

    Public Sub Clear()
        Major = 0
        Minor = 0
        Revision = 0
        Build = 0
    End Sub

    Public Function VersionString() As String
        Return Major.ToString & "." & Minor.ToString & "." & Revision.ToString & "." & Build.ToString
    End Function

End Class
