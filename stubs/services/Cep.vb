' Cep.vb — part of StandIn.exe: the stand-in for the CEP lookup at
' http://cep.republicavirtual.com.br/web_cep.php?cep=<cep>&formato=xml (read by AFuncoes.Pesquisa_CEP
' through DataSet.ReadXml). Looks the CEP up in a data file — env STANDIN_CEP_FILE, else cep.txt
' beside StandIn.exe (lines "cep;uf;cidade;bairro;tipo_logradouro;logradouro", UTF-8) — and answers
' <webservicecep> with resultado 1 and the address, or resultado 0 (empty fields) when not found.

Public Module Cep

    Private Function DataFile() As String
        Dim f = Environment.GetEnvironmentVariable("STANDIN_CEP_FILE")
        If String.IsNullOrEmpty(f) Then f = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "cep.txt")
        Return f
    End Function

    Public Function Handle(req As HttpRequest) As HttpResponse
        If Not req.Path.Equals("/web_cep.php", StringComparison.OrdinalIgnoreCase) Then Return HttpResponse.Text(404, "StandIn CEP: only /web_cep.php")
        If req.Method <> "GET" Then Return HttpResponse.Text(405, "StandIn CEP: GET only")
        If Not req.QueryValue("formato").Equals("xml", StringComparison.OrdinalIgnoreCase) Then
            Return HttpResponse.Text(400, "StandIn CEP: only formato=xml is answered")
        End If

        Dim wanted = FiscalDoc.Digits(req.QueryValue("cep"))
        Dim found As String() = Nothing
        If wanted.Length = 8 AndAlso File.Exists(DataFile()) Then
            For Each line In File.ReadAllLines(DataFile(), Encoding.UTF8)
                If line.Trim() = "" OrElse line.TrimStart().StartsWith("#") Then Continue For
                Dim f = line.Split(";"c)
                If f.Length >= 6 AndAlso FiscalDoc.Digits(f(0)) = wanted Then
                    found = f
                    Exit For
                End If
            Next
        End If

        Dim x As New XElement("webservicecep")
        If found IsNot Nothing Then
            x.Add(New XElement("resultado", "1"), New XElement("resultado_txt", "sucesso - cep completo"))
        Else
            x.Add(New XElement("resultado", "0"), New XElement("resultado_txt", "sucesso - cep nao encontrado"))
        End If
        Dim names = {"uf", "cidade", "bairro", "tipo_logradouro", "logradouro"}
        For i = 0 To names.Length - 1
            x.Add(New XElement(names(i), If(found Is Nothing, "", found(i + 1).Trim())))
        Next
        Return HttpResponse.Xml(200, "<?xml version=""1.0"" encoding=""utf-8""?>" & vbLf & x.ToString())
    End Function
End Module
