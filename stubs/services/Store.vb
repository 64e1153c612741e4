' Store.vb — part of StandIn.exe (the stand-in for the outside services): the folder store under
' STANDIN_DIR. Each service has its own subfolder (nfe, invoicy, xmlservice, cep, nfce-downloads,
' other); every request received is kept in <service>/received/ with the answer given, and the
' services keep their documents beside it. One lock serialises all store changes.

Public Module Store

    Public ReadOnly Gate As New Object()
    Private _count As Integer

    ''' <summary>STANDIN_DIR/&lt;parts...&gt;, created.</summary>
    Public Function Folder(ParamArray parts As String()) As String
        Dim p = Path.Combine({Program.StoreRoot}.Concat(parts).ToArray())
        Directory.CreateDirectory(p)
        Return p
    End Function

    ''' <summary>Keeps one request and its answer: received/&lt;time&gt;-&lt;n&gt;-&lt;method&gt;.txt</summary>
    Public Sub Record(service As String, req As HttpRequest, resp As HttpResponse)
        Dim n = Threading.Interlocked.Increment(_count)
        Dim name = Date.Now.ToString("yyyyMMdd-HHmmss-fff") & "-" & n.ToString("0000") & "-" & req.Method & ".txt"
        Dim sb As New StringBuilder()
        sb.Append("(" & req.Scheme & ") ").Append(req.HeaderText).Append(vbCrLf).Append(vbCrLf)
        sb.Append(req.BodyText).Append(vbCrLf)
        sb.Append("---- answer: ").Append(resp.Status).Append(" ").Append(resp.ContentType).Append(" ----").Append(vbCrLf)
        If resp.ContentType.StartsWith("application/pdf") Then
            sb.Append("(" & resp.Body.Length & " bytes of PDF)")
        Else
            sb.Append(resp.BodyText)
        End If
        File.WriteAllText(Path.Combine(Folder(service, "received"), name), sb.ToString(), New UTF8Encoding(False))
    End Sub

    ''' <summary>Next value of a counter kept in STANDIN_DIR/&lt;service&gt;/&lt;name&gt;.seq (starts at 1).</summary>
    Public Function NextNumber(service As String, name As String) As Long
        SyncLock Gate
            Dim f = Path.Combine(Folder(service), name & ".seq")
            Dim v As Long = 0
            If File.Exists(f) Then Long.TryParse(File.ReadAllText(f).Trim(), v)
            v += 1
            File.WriteAllText(f, v.ToString())
            Return v
        End SyncLock
    End Function

    ''' <summary>A file name safe on any system.</summary>
    Public Function SafeName(s As String) As String
        Dim sb As New StringBuilder()
        For Each c In s
            sb.Append(If(Char.IsLetterOrDigit(c) OrElse c = "-"c OrElse c = "_"c OrElse c = "."c, c, "_"c))
        Next
        Return sb.ToString()
    End Function
End Module
