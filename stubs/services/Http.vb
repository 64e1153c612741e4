' Http.vb — part of StandIn.exe (the stand-in for the outside services): a small HTTP/1.1 reader
' and writer over a stream (plain socket or TLS). Reads the request line, the headers and a body
' given by Content-Length or sent chunked; answers "Expect: 100-continue". Answers always carry
' Content-Length and "Connection: close".

Public Class HttpRequest
    Public Method As String = ""
    Public Target As String = ""          ' as sent: absolute URI, origin path, or host:port (CONNECT)
    Public Scheme As String = "http"
    Public Host As String = ""            ' lower case, no port
    Public Path As String = "/"
    Public Query As String = ""           ' without "?"
    Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public HeaderText As String = ""      ' request line and headers as received
    Public Body As Byte() = New Byte() {}

    Public ReadOnly Property PathAndQuery As String
        Get
            Return Path & If(Query = "", "", "?" & Query)
        End Get
    End Property

    Public ReadOnly Property BodyText As String
        Get
            Return Encoding.UTF8.GetString(Body)
        End Get
    End Property

    Public Function Header(name As String) As String
        Dim v As String = Nothing
        If Headers.TryGetValue(name, v) Then Return v
        Return ""
    End Function

    ''' <summary>Value of one query parameter (URL-decoded), "" when absent.</summary>
    Public Function QueryValue(name As String) As String
        For Each part In Query.Split("&"c)
            Dim eq = part.IndexOf("="c)
            Dim k = If(eq < 0, part, part.Substring(0, eq))
            If String.Equals(Uri.UnescapeDataString(k), name, StringComparison.OrdinalIgnoreCase) Then
                Return If(eq < 0, "", Uri.UnescapeDataString(part.Substring(eq + 1).Replace("+", " ")))
            End If
        Next
        Return ""
    End Function

    ''' <summary>Reads one request; Nothing when the peer closed before sending one.</summary>
    Public Shared Function Read(s As Stream, scheme As String, tunnelHost As String) As HttpRequest
        Dim head As String = ReadHead(s)
        If head Is Nothing Then Return Nothing
        Dim req As New HttpRequest With {.Scheme = scheme, .HeaderText = head}
        Dim lines = head.Split({vbCrLf}, StringSplitOptions.None)
        Dim first = lines(0).Split(" "c)
        If first.Length < 3 Then Throw New InvalidDataException("bad request line: " & lines(0))
        req.Method = first(0).ToUpperInvariant()
        req.Target = first(1)
        For i = 1 To lines.Length - 1
            Dim c = lines(i).IndexOf(":"c)
            ' A header name sent twice keeps only its last value here, whereas HTTP lets repeated
            ' fields be joined into one comma-separated value.
            If c > 0 Then req.Headers(lines(i).Substring(0, c).Trim()) = lines(i).Substring(c + 1).Trim()
        Next
        If req.Method = "CONNECT" Then Return req

        Dim target = req.Target
        If target.StartsWith("http://", StringComparison.OrdinalIgnoreCase) OrElse target.StartsWith("https://", StringComparison.OrdinalIgnoreCase) Then
            Dim u As New Uri(target)
            req.Host = u.Host.ToLowerInvariant()
            target = u.PathAndQuery
        Else
            req.Host = If(tunnelHost, req.Header("Host").Split(":"c)(0)).ToLowerInvariant()
        End If
        Dim q = target.IndexOf("?"c)
        req.Path = If(q < 0, target, target.Substring(0, q))
        req.Query = If(q < 0, "", target.Substring(q + 1))

        If req.Header("Expect").ToLowerInvariant().Contains("100-continue") Then
            Dim cont = Encoding.ASCII.GetBytes("HTTP/1.1 100 Continue" & vbCrLf & vbCrLf)
            s.Write(cont, 0, cont.Length)
            s.Flush()
        End If

        If req.Header("Transfer-Encoding").ToLowerInvariant().Contains("chunked") Then
            req.Body = ReadChunked(s)
        ElseIf req.Header("Content-Length") <> "" Then
            req.Body = ReadExactly(s, Integer.Parse(req.Header("Content-Length")))
        End If
        Return req
    End Function

    Private Shared Function ReadHead(s As Stream) As String
        Dim buf As New MemoryStream()
        Do
            Dim b = s.ReadByte()
            If b < 0 Then
                If buf.Length = 0 Then Return Nothing
                Throw New EndOfStreamException("connection closed inside the headers")
            End If
            buf.WriteByte(CByte(b))
            If buf.Length > 65536 Then Throw New InvalidDataException("headers too long")
            Dim n = buf.Length
            If n >= 4 Then
                Dim a = buf.GetBuffer()
                If a(CInt(n - 4)) = 13 AndAlso a(CInt(n - 3)) = 10 AndAlso a(CInt(n - 2)) = 13 AndAlso a(CInt(n - 1)) = 10 Then
                    Return Encoding.ASCII.GetString(a, 0, CInt(n - 4))
                End If
            End If
        Loop
    End Function

    Private Shared Function ReadLine(s As Stream) As String
        Dim sb As New StringBuilder()
        Do
            Dim b = s.ReadByte()
            If b < 0 Then Throw New EndOfStreamException("connection closed inside a chunk header")
            If b = 10 Then Exit Do
            If b <> 13 Then sb.Append(ChrW(b))
        Loop
        Return sb.ToString()
    End Function

    Private Shared Function ReadExactly(s As Stream, count As Integer) As Byte()
        Dim data(count - 1) As Byte
        Dim got = 0
        While got < count
            Dim n = s.Read(data, got, count - got)
            If n <= 0 Then Throw New EndOfStreamException("connection closed inside the body")
            got += n
        End While
        Return data
    End Function

    Private Shared Function ReadChunked(s As Stream) As Byte()
        Dim body As New MemoryStream()
        Do
            Dim sizeLine = ReadLine(s).Split(";"c)(0).Trim()
            Dim size = Convert.ToInt32(sizeLine, 16)
            If size = 0 Then
                Do While ReadLine(s) <> ""   ' trailers
                Loop
                Exit Do
            End If
            Dim chunk = ReadExactly(s, size)
            body.Write(chunk, 0, chunk.Length)
            ReadLine(s)
        Loop
        Return body.ToArray()
    End Function
End Class

Public Class HttpResponse
    Public Status As Integer = 200
    Public ContentType As String = "text/plain; charset=utf-8"
    Public Body As Byte() = New Byte() {}

    Public Shared Function Text(status As Integer, content As String, Optional contentType As String = "text/plain; charset=utf-8") As HttpResponse
        Return New HttpResponse With {.Status = status, .ContentType = contentType, .Body = New UTF8Encoding(False).GetBytes(content)}
    End Function

    Public Shared Function Xml(status As Integer, content As String) As HttpResponse
        Return Text(status, content, "text/xml; charset=utf-8")
    End Function

    Public Shared Function Bytes(status As Integer, content As Byte(), contentType As String) As HttpResponse
        Return New HttpResponse With {.Status = status, .ContentType = contentType, .Body = content}
    End Function

    Public ReadOnly Property BodyText As String
        Get
            Return Encoding.UTF8.GetString(Body)
        End Get
    End Property

    Public Shared Function Reason(code As Integer) As String
        Select Case code
            Case 200 : Return "OK"
            Case 400 : Return "Bad Request"
            Case 401 : Return "Unauthorized"
            Case 404 : Return "Not Found"
            Case 405 : Return "Method Not Allowed"
            Case 500 : Return "Internal Server Error"
            Case 502 : Return "Bad Gateway"
            Case 503 : Return "Service Unavailable"
            ' Codes not listed get the phrase "Status" instead of their standard reason phrase,
            ' such as "Forbidden" for 403 or "Created" for 201.
            Case Else : Return "Status"
        End Select
    End Function

    Public Sub Write(s As Stream)
        Dim head = "HTTP/1.1 " & Status & " " & Reason(Status) & vbCrLf &
                   "Content-Type: " & ContentType & vbCrLf &
                   "Content-Length: " & Body.Length & vbCrLf &
                   "Connection: close" & vbCrLf &
                   "Server: ZendaRia-StandIn" & vbCrLf & vbCrLf
        Dim h = Encoding.ASCII.GetBytes(head)
        s.Write(h, 0, h.Length)
        s.Write(Body, 0, Body.Length)
        s.Flush()
    End Sub
End Class
