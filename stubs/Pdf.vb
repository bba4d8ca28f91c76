' Part of the report stand-ins (ReportServer, RepPdv): writes a small, valid one-page PDF that
' shows the given lines of text in Helvetica.
Module Pdf
    Sub Write(path As String, ParamArray lines As String())
        Dim content = "BT /F1 14 Tf 72 758 Td 20 TL" & String.Concat(lines.Select(Function(line) " (" & line.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)") & ") '")) & " ET"
        Dim objects = {"<< /Type /Catalog /Pages 2 0 R >>",
                       "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                       "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 612 792] /Resources << /Font << /F1 5 0 R >> >> /Contents 4 0 R >>",
                       "<< /Length " & content.Length & " >>" & vbLf & "stream" & vbLf & content & vbLf & "endstream",
                       "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>"}
        ' Latin-1 writes one byte a character, so the lengths and offsets count characters.
        Dim pdf As New Text.StringBuilder("%PDF-1.4" & vbLf)
        Dim xref = "xref" & vbLf & "0 " & objects.Length + 1 & vbLf & "0000000000 65535 f " & vbLf
        For i = 0 To objects.Length - 1
            xref &= pdf.Length.ToString("D10") & " 00000 n " & vbLf
            pdf.Append(i + 1 & " 0 obj" & vbLf & objects(i) & vbLf & "endobj" & vbLf)
        Next
        pdf.Append(xref & "trailer" & vbLf & "<< /Size " & objects.Length + 1 & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & pdf.Length & vbLf & "%%EOF" & vbLf)
        IO.File.WriteAllBytes(path, Text.Encoding.GetEncoding(28591).GetBytes(pdf.ToString()))
    End Sub
End Module
