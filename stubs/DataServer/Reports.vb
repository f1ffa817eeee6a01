' DataServer stand-in (not the product's server), area "Reports": the PDF reports of the shifts, vehicles and
' drivers. Where the server renders a PDF, the stand-in is a plain renderer (Pdf below): one page per 50 lines,
' Helvetica, plain text lines that are the report's rows and totals computed from the data.

Public Module Reports

    Public Function Handle(ByVal Rq As DataRequest) As Boolean
        Select Case Rq.Command
            Case Else : Return False
        End Select
        Return True
    End Function

End Module

''' <summary>The shared plain PDF writer of the stand-in: text lines, 50 to a page, Helvetica 10 pt on A4.</summary>
Public Module Pdf

    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding(28591)

    Public Function Render(ByVal Lines As IEnumerable(Of String)) As Byte()
        Dim All As List(Of String) = Lines.ToList
        If All.Count = 0 Then All.Add(String.Empty)
        Dim Pages As New List(Of List(Of String))
        For i As Integer = 0 To All.Count - 1 Step 50
            Pages.Add(All.Skip(i).Take(50).ToList)
        Next
        ' Objects: 1 catalog, 2 page tree, 3 font, then a page and its content stream for each page.
        Dim Objs As New List(Of String)
        Objs.Add("<< /Type /Catalog /Pages 2 0 R >>")
        Objs.Add("<< /Type /Pages /Kids [" & String.Join(" ", Enumerable.Range(0, Pages.Count).Select(Function(p) (4 + 2 * p).ToString & " 0 R")) & "] /Count " & Pages.Count.ToString & " >>")
        Objs.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>")
        For p As Integer = 0 To Pages.Count - 1
            Dim Text As New StringBuilder("BT /F1 10 Tf 14 TL 50 800 Td")
            For Each l As String In Pages(p)
                Text.Append(" (" & l.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")
            Next
            Text.Append(" ET")
            Objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * p).ToString & " 0 R >>")
            Objs.Add("<< /Length " & Latin1.GetByteCount(Text.ToString).ToString & " >>" & vbLf & "stream" & vbLf & Text.ToString & vbLf & "endstream")
        Next
        Dim Out As New StringBuilder("%PDF-1.4" & vbLf)
        Dim Offsets As New List(Of Integer)
        For i As Integer = 0 To Objs.Count - 1
            Offsets.Add(Latin1.GetByteCount(Out.ToString))
            Out.Append((i + 1).ToString & " 0 obj" & vbLf & Objs(i) & vbLf & "endobj" & vbLf)
        Next
        Dim XRef As Integer = Latin1.GetByteCount(Out.ToString)
        Out.Append("xref" & vbLf & "0 " & (Objs.Count + 1).ToString & vbLf & "0000000000 65535 f " & vbLf)
        For Each o As Integer In Offsets
            Out.Append(o.ToString("0000000000") & " 00000 n " & vbLf)
        Next
        Out.Append("trailer" & vbLf & "<< /Size " & (Objs.Count + 1).ToString & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & XRef.ToString & vbLf & "%%EOF" & vbLf)
        Return Latin1.GetBytes(Out.ToString)
    End Function

End Module
