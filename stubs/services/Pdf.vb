' Pdf.vb — part of StandIn.exe (the stand-in for the outside services): writes a minimal valid
' PDF 1.4 by hand (one page, Helvetica text lines, a correct xref table), used for the DANFE /
' NFC-e PDFs that the authorizer stand-ins hand out.

Public Module Pdf

    Private ReadOnly Latin1 As Encoding = Encoding.GetEncoding("iso-8859-1")

    Private Function Escape(s As String) As String
        Dim sb As New StringBuilder()
        For Each c In s
            Select Case c
                Case "\"c, "("c, ")"c : sb.Append("\"c).Append(c)
                Case Else : sb.Append(If(AscW(c) < 32 OrElse AscW(c) > 255, "?"c, c))
            End Select
        Next
        Return sb.ToString()
    End Function

    ''' <summary>One page (420 x 595 pt) with the given lines of text, top down.</summary>
    Public Function Make(lines As IEnumerable(Of String)) As Byte()
        Dim content As New StringBuilder("BT /F1 9 Tf 30 560 Td 14 TL" & vbLf)
        For Each l In lines
            content.Append("(" & Escape(l) & ") Tj T*" & vbLf)
        Next
        content.Append("ET" & vbLf)
        Dim stream = Latin1.GetBytes(content.ToString())

        Dim objs As String() = {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 420 595] /Resources << /Font << /F1 4 0 R >> >> /Contents 5 0 R >>",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica /Encoding /WinAnsiEncoding >>",
            Nothing}

        Dim ms As New MemoryStream()
        Dim put = Sub(s As String)
                      Dim b = Latin1.GetBytes(s)
                      ms.Write(b, 0, b.Length)
                  End Sub
        put("%PDF-1.4" & vbLf & "%" & ChrW(226) & ChrW(227) & ChrW(207) & ChrW(211) & vbLf)
        Dim offsets As New List(Of Long)
        For i = 0 To objs.Length - 1
            offsets.Add(ms.Position)
            If objs(i) IsNot Nothing Then
                put((i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Else
                put((i + 1) & " 0 obj" & vbLf & "<< /Length " & stream.Length & " >>" & vbLf & "stream" & vbLf)
                ms.Write(stream, 0, stream.Length)
                put("endstream" & vbLf & "endobj" & vbLf)
            End If
        Next
        Dim xref = ms.Position
        put("xref" & vbLf & "0 " & (objs.Length + 1) & vbLf & "0000000000 65535 f" & vbCrLf)
        For Each o In offsets
            put(o.ToString("0000000000") & " 00000 n" & vbCrLf)
        Next
        put("trailer" & vbLf & "<< /Size " & (objs.Length + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF" & vbLf)
        Return ms.ToArray()
    End Function
End Module
