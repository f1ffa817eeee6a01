''' <summary>
''' Shift data of one person and day as getPersShtTotal (QuavitoMainForm) builds it: the short code
''' of the shift and the codes of the secondary assignments (Nebenbelegungen) of that day.
''' </summary>
Friend Class QuavitoPlugInV423_21
    Friend lstNebenBelegung As New List(Of String)
    Friend strKzShift As String = String.Empty
End Class
